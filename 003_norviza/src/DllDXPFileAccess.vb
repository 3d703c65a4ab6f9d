Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

''' <summary>
''' The reader of the DXP recorders' files (DBD, DBE) through their file-access library, built as
''' DllDXADVFileAccess: with handle 0 a reader opens the file by name and closes it before
''' returning, any other handle is the caller's and stays open. Errors are logged, not rethrown;
''' outputs set before an error keep their values.
''' </summary>
Module DllDXPFileAccess

#Region "DLL Functions"

    ''' <summary>
    ''' The entry points of the DXP library. Where the data are alike they have the shape of the DX
    ''' Advanced ones: text outputs are ByVal Strings (a char buffer the library fills, callers pass
    ''' FixedLengthString.Value), data outputs take the first element of the caller's array.
    ''' </summary>
    Friend Declare Function DllDXPopenReadFile Lib "DllDXPFileAccess" (ByVal filename As String, ByRef fileType As Integer, ByRef Handle As Integer) As Integer
    Friend Declare Sub DllDXPcloseReadFile Lib "DllDXPFileAccess" (ByRef Handle As Integer)
    Friend Declare Function DllDXPGetCnctInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, ByRef startDataNo As DXADVInt64, ByRef endDataNo As DXADVInt64, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef fileType As Integer, ByRef timeChangeCnt As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer, ByRef guid As Byte, ByRef fileNo As Integer) As Integer
    Friend Declare Sub DllDXPtoDateTime Lib "DllDXPFileAccess" (ByVal time As Integer, ByRef pYear As Integer, ByRef pMonth As Integer, ByRef pDay As Integer, ByRef pHour As Integer, ByRef pMinute As Integer, ByRef pSecond As Integer)
    Friend Declare Function DllDXPGetFileInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal deviceType As String, ByVal fileMessage As String, ByRef crcStatus As Integer, ByRef userFlag As Integer) As Integer
    Friend Declare Function DllDXPGetSampleDataInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trigmsec As Integer, ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, ByRef alarmNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    Friend Declare Function DllDXPGetChannelNumInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef extChNum As Integer) As Integer
    Friend Declare Function DllDXPGetChannelInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal chname As String, ByVal tag As String, ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    Friend Declare Function DllDXPGetShortData Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Short, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllDXPGetLongData Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Integer, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllDXPGetAlarmData Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal num As Integer, ByRef data As Byte) As Integer
    Friend Declare Function DllDXPGetAlarmInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef chIndex As Integer, ByRef alarmType As Integer, ByRef level As Integer, ByRef startNo As Integer, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endNo As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef ackNo As Integer, ByRef ackTime As Integer, ByRef ackmsec As Integer, ByRef ackUserFlag As Integer, ByVal ackUser As String) As Integer
    Friend Declare Function DllDXPGetMessageNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllDXPGetMessage Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, ByVal msgStr As String, ByRef action As Integer, ByRef writeGroup As DXADVInt64, ByRef msgTime As Integer, ByRef msgmsec As Integer, ByRef actTime As Integer, ByRef actmsec As Integer) As Integer
    Friend Declare Function DllDXPGetBatchInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
    Friend Declare Function DllDXPGetBatchNames Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
    Friend Declare Function DllDXPGetBatchComment Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef cmtTime As Integer, ByRef cmtmsec As Integer, ByVal userName As String, ByVal comment As String) As Integer
    Friend Declare Function DllDXPGetBatchDescriptionNum Lib "DllDXPFileAccess" (ByVal Handle As Integer) As Integer
    Friend Declare Function DllDXPGetBatchDescription Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal title As String, ByVal text As String) As Integer
    Friend Declare Function DllDXPGetGroupNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllDXPGetGroupInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal groupName As String, ByRef chNum As Integer) As Integer
    Friend Declare Function DllDXPGetGroupChannel Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal groupIndex As Integer, ByVal chIdxInGrp As Integer, ByRef chIndex As Integer) As Integer
    Friend Declare Function DllDXPGetUserNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllDXPGetUserInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal userName As String, ByVal userID As String, ByVal userPW As String) As Integer
    Friend Declare Function DllDXPGetOpeLogNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllDXPGetOpeLogInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef logSerial As Integer, ByRef configSerial As Integer, ByRef dataNo As Integer, ByRef inputType As Integer, ByRef action As Integer, ByVal userName As String, ByRef logTime As Integer, ByRef logmsec As Integer) As Integer
    Friend Declare Function DllDXPGetSignData Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef level As Integer, ByRef status As Integer, ByVal userName As String, ByVal comment As String, ByRef signTime As Integer, ByRef signmsec As Integer, ByRef action As Integer) As Integer

#End Region

#Region "Variables"

    ''' <summary>
    ''' The text buffers the library fills, shared by the readers of this module; each call
    ''' overwrites what the one before left.
    ''' </summary>
    Dim serialNo As VB6.FixedLengthString
    Dim deviceType As VB6.FixedLengthString
    Dim startUser As VB6.FixedLengthString
    Dim stopUser As VB6.FixedLengthString
    Dim userName As VB6.FixedLengthString
    Dim groupName As VB6.FixedLengthString
    Dim comment As VB6.FixedLengthString
    Dim text As VB6.FixedLengthString
    Dim batchName As VB6.FixedLengthString
    Dim title As VB6.FixedLengthString
    Dim chname As VB6.FixedLengthString
    Dim tag As VB6.FixedLengthString
    Dim Unit As VB6.FixedLengthString
    Dim GUID() As Byte

    ''' <summary>The connection info of the file last read (sub_DXPCnctInfo).</summary>
    Dim startDataNo, endDataNo As DXADVInt64
    Dim startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, FileNo As Integer

    ''' <summary>The channel last read (fkt_DXPChannel).</summary>
    Dim chType, dataType, decPnt, Color, yAxis, linScl, logMin, logMax As Integer
    Dim min, max As Double

    ''' <summary>
    ''' The characters the readers keep of a text the library returns.
    ''' </summary>
    Private Const sTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

    ''' <summary>Alarm types 0 to 8, long and short.</summary>
    Private ReadOnly arAlarmType() As String = {"OFF", "Absolute value High", "Absolute value Low", "Difference High", "Difference Low", "Rate of change High", "Rate of change Low", "Delay High", "Delay Low"}
    Private ReadOnly arAlarmTypeShort() As String = {"O", "H", "L", "dH", "dL", "rH", "rL", "tH", "tL"}
    ''' <summary>Operation codes 0 to 7 of the operating log, long and short.</summary>
    Private ReadOnly arOpeAction() As String = {"Login", "Logout", "Memory start", "Memory stop", "Setting change", "Alarm acknowledge", "Time change", "Message"}
    Private ReadOnly arOpeActionShort() As String = {"LOGIN", "LOGOUT", "START", "STOP", "SET", "ACK", "TIME", "MSG"}
    ''' <summary>Signature status -1 to 2.</summary>
    Private ReadOnly arSignStatus() As String = {"Unsigned", "unknown", "Pass", "Fail"}

#End Region

    ''' <summary>
    ''' The module creates its buffers before any of its members is used.
    ''' </summary>
    Sub New()
        sub_DXPClearValues()
    End Sub

    ''' <summary>
    ''' Creates the shared text buffers, empty, with the sizes the library writes into them: serial
    ''' number, device type, user and group names 20, comments and texts 50, batch name and
    ''' description title 32, channel name 16, tag 32, unit 8; and the 16-byte GUID buffer.
    ''' </summary>
    Friend Sub sub_DXPClearValues()
        serialNo = New VB6.FixedLengthString(20)
        deviceType = New VB6.FixedLengthString(20)
        startUser = New VB6.FixedLengthString(20)
        stopUser = New VB6.FixedLengthString(20)
        userName = New VB6.FixedLengthString(20)
        groupName = New VB6.FixedLengthString(20)
        comment = New VB6.FixedLengthString(50)
        text = New VB6.FixedLengthString(50)
        batchName = New VB6.FixedLengthString(32)
        title = New VB6.FixedLengthString(32)
        chname = New VB6.FixedLengthString(16)
        tag = New VB6.FixedLengthString(32)
        Unit = New VB6.FixedLengthString(8)
        GUID = New Byte(15) {}
    End Sub

    Private Sub sub_DXPCnctInfo(ByVal lhandler As Integer)
        DllDXPGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
    End Sub

    ''' <summary>
    ''' Reads the channel at lChIndex into the channel fields and returns its number, the digits of
    ''' its name ("CH012" gives 12); sName gets the name.
    ''' </summary>
    Private Function fkt_DXPChannel(ByVal lhandler As Integer, ByVal lChIndex As Integer, Optional ByRef sName As String = "") As Integer
        chname.Value = ""
        tag.Value = ""
        Unit.Value = ""
        DllDXPGetChannelInfo(lhandler, lChIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
        sName = fkt_StrFilter(chname.Value, sTextChars, True)
        Return CInt(Val(fkt_StrFilter(sName, "0123456789", True)))
    End Function

    ''' <summary>
    ''' Reads lNum min (lMinMax 0) or max (1) values of the channel at lChIndex, which
    ''' fkt_DXPChannel read last, into iLong: as short or long data by its data type.
    ''' </summary>
    Private Sub sub_DXPData(ByVal lhandler As Integer, ByVal lChIndex As Integer, ByVal lMinMax As Integer, ByVal lNum As Integer, ByVal iLong() As Integer)
        Dim iShort(lNum) As Short, lTime, lMsec As Integer
        If dataType = 0 Then
            DllDXPGetShortData(lhandler, lChIndex, 0, lMinMax, lNum, iShort(0), lTime, lMsec)
            Array.Copy(iShort, iLong, lNum)
        Else
            DllDXPGetLongData(lhandler, lChIndex, 0, lMinMax, lNum, iLong(0), lTime, lMsec)
        End If
    End Sub

    ''' <summary>
    ''' How an entry was given, as the recorder codes it for messages, batch start and stop, the
    ''' operating log and signatures: 0 and 1 key, 2 remote, 3 communication, 4 event, 5 system.
    ''' </summary>
    Private Function fkt_DXPEntryType(ByVal lCode As Integer) As String
        Select Case lCode
            Case 0, 1
                Return "Key entry"
            Case 2
                Return "Remote entry"
            Case 3
                Return "Communication entry"
            Case 4
                Return "Event entry"
            Case 5
                Return "System entry"
            Case Else
                Return "unknown"
        End Select
    End Function

    ''' <summary>The name of code lCode in a table that starts at code 0; sUnknown outside it.</summary>
    Private Function fkt_DXPCodeName(ByVal arName() As String, ByVal lCode As Integer, Optional ByVal sUnknown As String = "") As String
        If lCode < 0 OrElse lCode >= arName.Length Then Return sUnknown
        Return arName(lCode)
    End Function

    ''' <summary>
    ''' The value of a raw sample of the channel fkt_DXPChannel read last, by its scaling kind as in
    ''' DXADVGetMeasDataEx: kinds 4 and 5 hold the decade times 1000 (2000 gives 100), kind 3 maps
    ''' the scale span onto the decades logMin to logMax (fkt_logvalue), any other kind is linear;
    ''' each is divided by 10 ^ decimals.
    ''' </summary>
    Private Function fkt_DXPValue(ByVal lRaw As Integer) As Double
        Select Case linScl
            Case 4, 5
                Return 10 ^ (lRaw / 1000) / 10 ^ decPnt
            Case 3
                Return DllDXADVFileAccess.fkt_logvalue(lRaw / 10 ^ decPnt, logMax, logMin, min / 10 ^ decPnt, max / 10 ^ decPnt)
            Case Else
                Return lRaw / 10 ^ decPnt
        End Select
    End Function

    ''' <summary>
    ''' Reads the header into display strings and counts, as DXADVGetInfo. sFileType tells display
    ''' data (file type ending in hex 2) from event data (ending in 1); start, end and trigger come
    ''' as "date time.msec" (the trigger also split); sSampleRate is the interval in ms,
    ''' sTimeCorrect the number of time changes, the conditions are the start and end factors.
    ''' Started and stopped by (how, see fkt_DXPEntryType) and their users come from the batch info,
    ''' lUserInfo is the number of login users, lUserFlag tells that the file was recorded with
    ''' login, lAlarmON is the number of alarms still on at the end of the file, sGroupName joins
    ''' the group names with " - " and lChInGrpNum is the largest group.
    ''' </summary>
    Friend Sub DXPGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lUserFlag As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef lOperatinLogNum As Integer, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim lTotal, lExt, lTrigTime, lTrigMsec, lInterval, lChannelNum, lStartAction, lStopAction, lBatchFlag, lEndNo, n As Integer
        Dim arGroupName() As String = Nothing, arGroupChannelCount() As Integer = Nothing
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            sub_DXPCnctInfo(lhandler)
            sSerialNo = fkt_StrFilter(serialNo.Value, sTextChars, True)
            sFileType = fkt_FileTypeName(fileType)
            comment.Value = ""
            DllDXPGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lUserFlag)
            sDeviceType = fkt_StrFilter(deviceType.Value, sTextChars, True)
            sFileMessage = fkt_StrFilter(comment.Value, sTextChars, True)
            DllDXPGetChannelNumInfo(lhandler, lTotal, lMeasChannelCount, lMathChannelCount, lExt)
            DllDXPGetSampleDataInfo(lhandler, lTriggerNo, lTrigTime, lTrigMsec, lInterval, lValidDataCount, lChannelNum, lAlarmNum, lAlarmLevels)
            sSampleRate = lInterval.ToString
            sTimeCorrect = timeChangeCnt.ToString
            sStartingCond = startFactor.ToString
            sDividingCond = endFactor.ToString
            DisplayTimeDXP(startTime, startmsec, sStartTime, , , sStartTimeEasy)
            DisplayTimeDXP(endTime, endmsec, sEndTime, , , sEndTimeEasy)
            DisplayTimeDXP(lTrigTime, lTrigMsec, sTriggerDateTime, sTriggerDate, sTriggerTime)
            DllDXPGetBatchInfo(lhandler, lStartAction, lStopAction, startUser.Value, stopUser.Value, lBatchFlag)
            sStartUser = fkt_StrFilter(startUser.Value, sTextChars, True)
            sStopUser = fkt_StrFilter(stopUser.Value, sTextChars, True)
            sStartedBy = fkt_DXPEntryType(lStartAction)
            sStoppedBy = fkt_DXPEntryType(lStopAction)
            DllDXPGetUserNum(lhandler, lUserInfo)
            DXPGetGroupInfo(lhandler, sFileName, arGroupName, arGroupChannelCount, Nothing)
            If arGroupName IsNot Nothing Then
                lGroupNum = arGroupName.Length
                lChInGrpNum = arGroupChannelCount.Max
                sGroupName = String.Join(" - ", arGroupName)
            End If
            DllDXPGetMessageNum(lhandler, lEventNum)
            lAlarmON = 0
            For x As Integer = 0 To lAlarmNum - 1
                DllDXPGetAlarmInfo(lhandler, x, n, n, n, n, n, n, lEndNo, n, n, n, n, n, n, userName.Value)
                If lEndNo < 0 Then lAlarmON += 1
            Next
            DllDXPGetOpeLogNum(lhandler, lOperatinLogNum)
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the header through DXPGetInfo (which opens and closes the file), lists it in the list
    ''' box, with "File damaged!" first when the CRC check failed, and returns the name/value pairs.
    ''' On error the debug text goes into the list box and Nothing comes back, as in
    ''' fkt_ReadDXADVFileInfo.
    ''' </summary>
    Friend Function fkt_ReadDXPFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        Dim sbDebug As New StringBuilder
        sbDebug.Append("DllDXPFileAccess.fkt_ReadDXPFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        Try
            Dim lhandler, lOpenFileType As Integer
            If DllDXPopenReadFile(sFileName, lOpenFileType, lhandler) <> 0 Then Throw New IO.IOException("DllDXPopenReadFile cannot read " & sFileName)
            DllDXPcloseReadFile(lhandler)
            Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOperatinLogNum As Integer
            Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName, sStartTimeEasy, sEndTimeEasy As String
            DXPGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOperatinLogNum, sStartTimeEasy, sEndTimeEasy)
            Dim arData(,) As String = {{"sFileType", sFileType}, {"sDeviceType", sDeviceType}, {"sSerialNo", sSerialNo}, {"sFileMessage", sFileMessage},
                                       {"lMeasChannelCount", lMeasChannelCount}, {"lMathChannelCount", lMathChannelCount}, {"sSampleRate", sSampleRate},
                                       {"lValidDataCount", lValidDataCount}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime}, {"sStartTimeEasy", sStartTimeEasy},
                                       {"sEndTimeEasy", sEndTimeEasy}, {"sTriggerDateTime", sTriggerDateTime}, {"sTimeCorrect", sTimeCorrect},
                                       {"sStartedBy", sStartedBy & " " & sStartUser}, {"sStoppedBy", sStoppedBy & " " & sStopUser}, {"sGroupName", sGroupName},
                                       {"lAlarmNum", lAlarmNum}, {"lEventNum", lEventNum}, {"lUserInfo", lUserInfo}, {"lOperatinLogNum", lOperatinLogNum}}
            Dim arLabel() As String = {"File Type", "Device Type", "Serial No", "File Message", "Meas. Ch. Count", "Math Ch. Count", "Sampling Int.", "Data Count",
                                       "Start Time", "End Time", "", "", "Trigger", "Time Correct.", "Started by", "Stopped by", "Group Name", "Alarm Num.",
                                       "Event Num.", "User Num.", "Oper. Log Num."}
            Return fkt_ShowFileInfo(obj_lstview, lCRCStatus, arLabel, arData)
        Catch ex As Exception
            Return fkt_ShowFileInfoError(obj_lstview, sbDebug, ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills the report tags from the header, as DXADVGetFileElements: ti_F the file message, ti_R
    ''' the device type, ti_S the serial number, ti_C the file number, the date and time tags from
    ''' the start time, ti_1 to ti_36 the group names and, of an active batch, ti_B its name, ti_L to
    ''' ti_LLLL its lot number and ti_C1 to ti_C3 its comments. Returns the two-column array of tag
    ''' name and value; after an error only the ti_O and ti_B pairs.
    ''' </summary>
    Friend Function DXPGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetFileElements").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim lYear, lMonth, lDay, lHour, lMinute, lSecond, lCRCStatus, lUserFlag, lBatchFlag, lLotNo, lComments As Integer
        Dim s As String = "", sBatchName As String = "", sComment1 As String = "", sComment2 As String = "", sComment3 As String = ""
        Dim arGroupName() As String = Nothing
        Try
            sub_clearFormatTags()
            If lhandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            sub_DXPCnctInfo(lhandler)
            comment.Value = ""
            DllDXPGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lUserFlag)
            ti_F = fkt_StrFilter(comment.Value, sTextChars, True)
            ti_R = fkt_StrFilter(deviceType.Value, sTextChars, True)
            ti_S = fkt_StrFilter(serialNo.Value, sTextChars, True)
            ti_C = FileNo.ToString
            DllDXPtoDateTime(startTime, lYear, lMonth, lDay, lHour, lMinute, lSecond)
            DXPGetGroupInfo(lhandler, sFileName, arGroupName, Nothing, Nothing)
            DXPGetBatchInfo(lhandler, sFileName, lBatchFlag, sBatchName, lLotNo, s, s, s, sComment1, sComment2, sComment3, s, s, s, s, s, s, lComments)
            sub_SetFormatTags(lYear, lMonth, lDay, lHour, lMinute, lSecond, arGroupName, lBatchFlag, sBatchName, lLotNo, sComment1, sComment2, sComment3)
            If lhandle = 0 Then DllDXPcloseReadFile(lhandler)
            Return fkt_FormatTags()
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            If lhandle = 0 Then DllDXPcloseReadFile(lhandler)
            Return {{"ti_O", ""}, {"ti_B", ti_B}}
        End Try
    End Function

    ''' <summary>
    ''' Reads the batch, as DXADVGetBatchInfo: with the batch flag 0 only lBatchFlag is set and the
    ''' list stays empty. Else name and lot number, the comments (at most three, lCommentNumbers of
    ''' them; comment 1 to 3 with its user and time, which follows the current culture) and the
    ''' batch texts, of which the first three are application, supervisor and manager. The list
    ''' holds one row per comment (numbered from 1, text fields blank), then one per text (numbered
    ''' from 1, comment fields blank).
    ''' </summary>
    Friend Function DXPGetBatchInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchSupervisor As String, ByRef sBatchManager As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String, ByRef lCommentNumbers As Integer) As List(Of cls_ListBatchData)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetBatchInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim llistdata As New List(Of cls_ListBatchData)
        Dim lhandler As Integer = lHandle
        Dim lStartAction, lStopAction, lDigits, lCmtTime, lCmtMsec As Integer
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            DllDXPGetBatchInfo(lhandler, lStartAction, lStopAction, startUser.Value, stopUser.Value, lBatchFlag)
            If lBatchFlag <> 0 Then
                batchName.Value = ""
                DllDXPGetBatchNames(lhandler, batchName.Value, lBatchNo, lDigits)
                sBatchName = fkt_StrFilter(batchName.Value, sTextChars, True)
                Dim arComment() As String = {"", "", ""}, arUser() As String = {"", "", ""}, arTime() As String = {"", "", ""}
                lCommentNumbers = 0
                For k As Integer = 0 To 2
                    comment.Value = ""
                    userName.Value = ""
                    If DllDXPGetBatchComment(lhandler, k, lCmtTime, lCmtMsec, userName.Value, comment.Value) <> 0 Then Exit For
                    lCommentNumbers = k + 1
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = lDigits, .sBatchName = sBatchName, .lBatchCommentNo = k + 1,
                                                             .sbatchCoomentUser = fkt_StrFilter(userName.Value, sTextChars, True), .lBatchCommentTimeInSec = lCmtTime,
                                                             .lBatchCommentTimeInMSec = lCmtMsec, .sBatchComment = fkt_StrFilter(comment.Value, sTextChars, True),
                                                             .sbatchText = "", .sBatchTextTitel = ""}
                    arTime(k) = DisplayTimeDXP(lCmtTime, lCmtMsec, , ldata.sBatchCommentDate, , ldata.sBatchCommentTime).ToString
                    arComment(k) = ldata.sBatchComment
                    arUser(k) = ldata.sbatchCoomentUser
                    llistdata.Add(ldata)
                Next
                sBatchComment1 = arComment(0) : sBatchComment2 = arComment(1) : sBatchComment3 = arComment(2)
                sBatchCMMTusername1 = arUser(0) : sBatchCMMTusername2 = arUser(1) : sBatchCMMTusername3 = arUser(2)
                sBatchCMMTTime1 = arTime(0) : sBatchCMMTTime2 = arTime(1) : sBatchCMMTTime3 = arTime(2)
                Dim arText() As String = {"", "", ""}
                For k As Integer = 0 To DllDXPGetBatchDescriptionNum(lhandler) - 1
                    title.Value = ""
                    text.Value = ""
                    DllDXPGetBatchDescription(lhandler, k, title.Value, text.Value)
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = lDigits, .sBatchName = sBatchName, .sbatchCoomentUser = "",
                                                             .sBatchCommentDate = "", .sBatchCommentTime = "", .sBatchComment = "", .lBatchTextNo = k + 1,
                                                             .sbatchText = fkt_StrFilter(text.Value, sTextChars, True), .sBatchTextTitel = fkt_StrFilter(title.Value, sTextChars, True)}
                    If k < 3 Then arText(k) = ldata.sbatchText
                    llistdata.Add(ldata)
                Next
                sBatchApplication = arText(0) : sBatchSupervisor = arText(1) : sBatchManager = arText(2)
            End If
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
        Return llistdata
    End Function

    ''' <summary>
    ''' Reads the channel at chIndex, as DXADVGetChDataInfo: lChannelType 0 measured, 1 math, 2
    ''' external; iChannelNo the digits of the name (CShort throws above 32767, and the error is
    ''' logged).
    ''' </summary>
    Friend Sub DXPGetChDataInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetChDataInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            iChannelNo = CShort(fkt_DXPChannel(lhandler, chIndex, sChannelName))
            sChannelTag = fkt_StrFilter(tag.Value, sTextChars, True)
            sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)
            lChannelType = chType
            lChannelDecPoint = decPnt
            lChannelColor = Color
            dChannelMinVal = min
            dChannelMaxVal = max
            lChannelyAxis = yAxis
            lChannellinScl = linScl
            lChannellogMin = logMin
            lChannellogMax = logMax
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads alarm alarmNo (0-based): the channel number, when it came, went and was acknowledged
    ''' (data number, date and time with milliseconds; an alarm still on or not acknowledged gets
    ''' blank date and time and the number -1), type (table of DXADVGetAlarmInfoEx), level 1 to 4,
    ''' and whether a logged-in user acknowledged it, and who. An alarm number outside the file's
    ''' alarms leaves the outputs as they were.
    ''' </summary>
    Friend Sub DXPGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, ByRef lAlarmAckUserFlag As Integer, ByRef sAlarmAckUser As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetAlarmInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim lChIndex, lType, lStartTime, lStartMsec, lEndTime, lEndMsec, lAckTime, lAckMsec As Integer
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            userName.Value = ""
            If DllDXPGetAlarmInfo(lhandler, alarmNo, lChIndex, lType, lAlarmLevel, lAlarmStartNo, lStartTime, lStartMsec, lAlarmEndNo, lEndTime, lEndMsec, lAlarmAckNo, lAckTime, lAckMsec, lAlarmAckUserFlag, userName.Value) = 0 Then
                lAlarmChannelNo = fkt_DXPChannel(lhandler, lChIndex)
                DisplayTimeDXP(lStartTime, lStartMsec, , sAlarmStartDate, sAlarmStartTime)
                sAlarmEndDate = "" : sAlarmEndTime = "" : sAlarmAckDate = "" : sAlarmAckTime = ""
                If lAlarmEndNo >= 0 Then DisplayTimeDXP(lEndTime, lEndMsec, , sAlarmEndDate, sAlarmEndTime)
                If lAlarmAckNo >= 0 Then DisplayTimeDXP(lAckTime, lAckMsec, , sAlarmAckDate, sAlarmAckTime)
                sAlarmType = fkt_DXPCodeName(arAlarmType, lType)
                sAlarmTypeShort = fkt_DXPCodeName(arAlarmTypeShort, lType)
                sAlarmAckUser = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
            End If
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads message EventNo (0-based) through DXPGetEventInfoEx: sEventTime is the time without
    ''' milliseconds, sEventDataType how the message was entered. An event number outside the
    ''' file's messages leaves the outputs as they were.
    ''' </summary>
    Friend Sub DXPGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)
        Dim lstEvents As List(Of cls_ListEvents) = DXPGetEventInfoEx(lHandle, sFileName, False)
        If EventNo < 0 OrElse EventNo >= lstEvents.Count Then Exit Sub
        With lstEvents(EventNo)
            lEventScanNo = .lEventScanNo
            sEventDate = .sEventDate
            sEventTime = .sEventTime
            sEventDataType = .sEventActDataType
            lEventMessageNo = .lEventMessageNo
            lEventUserInfo = .lEventUserInfo
            sEventStr = .sEventStr
            sEventUser = .sEventUser
        End With
    End Sub

    ''' <summary>
    ''' Returns one entry per message, in file order, as DXADVGetEventInfoEx (whose bDemoVersion
    ''' masks nothing either): EventNo from 0, the data number, message number from 1, text, user,
    ''' how it was entered (lEventUserInfo, sEventActDataType), date and time, recorder seconds and
    ''' seconds and milliseconds as one number; a DXP message has no act time. With lhandle 0 the
    ''' file is opened and closed here. Errors are logged and the entries read so far come back.
    ''' </summary>
    Friend Function DXPGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetEventInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstEvents As New List(Of cls_ListEvents)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lNum, lDataIdx, lMsgNo, lAction, lMsgTime, lMsgMsec, lActTime, lActMsec As Integer
        Dim writeGroup As DXADVInt64
        Try
            If lhandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            DllDXPGetMessageNum(lhandler, lNum)
            For x As Integer = 0 To lNum - 1
                userName.Value = ""
                comment.Value = ""
                DllDXPGetMessage(lhandler, x, lDataIdx, userName.Value, lMsgNo, comment.Value, lAction, writeGroup, lMsgTime, lMsgMsec, lActTime, lActMsec)
                Dim clsEvent As New cls_ListEvents With {.EventNo = x, .lEventScanNo = lDataIdx, .lEventMessageNo = lMsgNo + 1, .lEventUserInfo = lAction,
                                                         .sEventStr = Trim(fkt_StrFilter(comment.Value, sTextChars, True)), .sEventUser = Trim(fkt_StrFilter(userName.Value, sTextChars, True)),
                                                         .sEventActDataType = fkt_DXPEntryType(lAction), .lTimeInSec = lMsgTime, .lTimeInMSec = lMsgTime * 1000L + lMsgMsec,
                                                         .lEventGroupID = 0, .sEventGroupName = "ALL"}
                DisplayTimeDXP(lMsgTime, lMsgMsec, , clsEvent.sEventDate, clsEvent.sEventTimeWithMsec, clsEvent.sEventTime)
                lstEvents.Add(clsEvent)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXPcloseReadFile(lhandler)
        Return lstEvents
    End Function

    ''' <summary>
    ''' Fills the arrays the caller sized, as DXADVGetMeasData: sChIndex(1 to UBound - 1) name the
    ''' channel numbers of the file's channels 0, 1, ...; row 0 of dDatamin and dDatamax gets that
    ''' number, rows 1 to iValidNum the min and max values, raw shifted by the caller's iDecPoint
    ''' (this form has no scaling flags; an event file leaves dDatamax as it was). sDate, sTime (with
    ''' milliseconds), sTimeEasy and sTimeMsec(0 to iValidNum - 1) get the time of each sample.
    ''' </summary>
    Friend Sub DXPGetMeasData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetMeasData").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim iShort(0) As Short, iLong(iValidNum) As Integer
        Dim lTime, lMsec As Integer
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            For k As Integer = 1 To UBound(sChIndex) - 1
                fkt_DXPChannel(lhandler, k - 1)
                For lMinMax As Integer = 0 To If(bEventFile, 0, 1)
                    sub_DXPData(lhandler, k - 1, lMinMax, iValidNum, iLong)
                    Dim dData(,) As Double = If(lMinMax = 0, dDatamin, dDatamax)
                    dData(0, k) = Val(sChIndex(k))
                    For i As Integer = 0 To iValidNum - 1
                        dData(i + 1, k) = AddDecimal(iLong(i), iDecPoint(k))
                    Next
                Next
            Next
            For i As Integer = 0 To iValidNum - 1
                DllDXPGetShortData(lhandler, 0, i, 0, 1, iShort(0), lTime, lMsec)
                DisplayTimeDXP(lTime, lMsec, , sDate(i), sTime(i), sTimeEasy(i), sTimeMsec(i))
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Returns one entry per selected channel and sample, by channel and then sample, as
    ''' DXADVGetMeasDataEx: values scaled by the channel's kind (fkt_DXPValue), of event data
    ''' (file type ending in hex 1) ValueMax = ValueMin; Channel is the channel number, ChannelIndex
    ''' its index in the file, lTimeInSec the recorder seconds and lTimeInMSec the milliseconds of
    ''' the sample. Channels are chosen by number: all without lists, else those in
    ''' sIncludeChannel, else all but those in sExcludeChannel (the exclude list wins when both are
    ''' given). sDate, sTime, sTimeEasy and sTimeMsec are sized here (one slot more than samples)
    ''' and filled. bDemoVersion (default True) masks samples 0, 5, 10, ...: values and alarm 0,
    ''' date and time "DEMO", here and in the arrays.
    ''' </summary>
    Friend Function DXPGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetMeasDataEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstValues As New List(Of cls_ListMeasurementValues)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lTrigIdx, lTrigTime, lTrigMsec, lInterval, lDataNum, lChannelNum, lAlarmNum, lAlarmLevels, lTotal, lMeas, lMath, lExt As Integer
        Try
            If lhandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            sub_DXPCnctInfo(lhandler)
            DllDXPGetSampleDataInfo(lhandler, lTrigIdx, lTrigTime, lTrigMsec, lInterval, lDataNum, lChannelNum, lAlarmNum, lAlarmLevels)
            DllDXPGetChannelNumInfo(lhandler, lTotal, lMeas, lMath, lExt)
            ReDim sDate(lDataNum), sTime(lDataNum), sTimeEasy(lDataNum), sTimeMsec(lDataNum)
            Dim sDateTime(lDataNum) As String, lTimeSec(lDataNum) As Integer, lTimeMsec(lDataNum) As Integer, dtTime(lDataNum) As Date
            Dim iShort(0) As Short, iLong(lDataNum) As Integer, dValue(1, lDataNum) As Double, bAlarm(lDataNum) As Byte
            For i As Integer = 0 To lDataNum - 1
                DllDXPGetShortData(lhandler, 0, i, 0, 1, iShort(0), lTimeSec(i), lTimeMsec(i))
                dtTime(i) = DisplayTimeDXP(lTimeSec(i), lTimeMsec(i), , sDate(i), sTime(i), sTimeEasy(i), sTimeMsec(i))
                sDateTime(i) = sDate(i) & " " & sTimeEasy(i)
                If bDemoVersion And i Mod 5 = 0 Then sDate(i) = "DEMO" : sTime(i) = "DEMO" : sTimeEasy(i) = "DEMO" : sDateTime(i) = "DEMO" : dtTime(i) = Nothing
            Next
            Dim bEventData As Boolean = Right(Hex(fileType), 1) = "1"
            For lCh As Integer = 0 To lMeas + lMath + Math.Max(lExt, 0) - 1
                Dim sName As String = ""
                Dim sNo As String = fkt_DXPChannel(lhandler, lCh, sName).ToString
                If Not IsNothing(sExcludeChannel) Then
                    If clsConvert.ConvArray2ListObject(sExcludeChannel).Contains(sNo) Then Continue For
                ElseIf Not IsNothing(sIncludeChannel) Then
                    If Not clsConvert.ConvArray2ListObject(sIncludeChannel).Contains(sNo) Then Continue For
                End If
                For lMinMax As Integer = 0 To If(bEventData, 0, 1)
                    sub_DXPData(lhandler, lCh, lMinMax, lDataNum, iLong)
                    For i As Integer = 0 To lDataNum - 1
                        dValue(lMinMax, i) = fkt_DXPValue(iLong(i))
                        If bEventData Then dValue(1, i) = dValue(0, i)
                    Next
                Next
                DllDXPGetAlarmData(lhandler, lCh, 0, lDataNum, bAlarm(0))
                For i As Integer = 0 To lDataNum - 1
                    Dim bMask As Boolean = bDemoVersion And i Mod 5 = 0
                    lstValues.Add(New cls_ListMeasurementValues With {.MeasurementIndex = i, .Channel = CInt(sNo), .ChannelIndex = lCh, .DecPoint = decPnt,
                                                                      .ValueMin = If(bMask, 0, dValue(0, i)), .ValueMax = If(bMask, 0, dValue(1, i)), .AlarmStatus = If(bMask, 0, bAlarm(i)),
                                                                      .lTimeInSec = lTimeSec(i), .lTimeInMSec = lTimeMsec(i), .sDate = sDate(i), .sTime = sTime(i),
                                                                      .sTimeEasy = sTimeEasy(i), .sTimeMsec = sTimeMsec(i), .sDateTime = sDateTime(i), .dtDateTime = dtTime(i),
                                                                      .sChannelName = sName, .sChannelTAG = fkt_StrFilter(tag.Value, sTextChars, True),
                                                                      .sChannelTAGComment = fkt_StrFilter(tag.Value, sTextChars, True), .sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)})
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXPcloseReadFile(lhandler)
        Return lstValues
    End Function

    ''' <summary>
    ''' Reads the operating log into parallel arrays (sized here, one entry per record, in file
    ''' order): date and time (without milliseconds), lLogNo from 1, the record's serial number,
    ''' the serial number of the settings then in force, the data number at the time, how the
    ''' operation was entered (fkt_DXPEntryType), what was done (arOpeAction, long and short;
    ''' "unknown" and "" for other codes) and the user.
    ''' </summary>
    Friend Sub DXPGetOperatingLogInf(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lOpeLogNum As Integer, ByRef sOpeDate() As String, ByRef sOpeTime() As String, ByRef lLogNo() As Integer, ByRef lLogNoSerial() As Integer, ByRef lConfigSerial() As Integer, ByRef lDataNo() As Integer, ByRef sInputType() As String, ByRef sOpeAction() As String, ByRef sOpeActionShort() As String, ByRef sUserName() As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetOperatingLogInf").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim lInput, lAction, lLogTime, lLogMsec As Integer
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            DllDXPGetOpeLogNum(lhandler, lOpeLogNum)
            ReDim sOpeDate(lOpeLogNum - 1), sOpeTime(lOpeLogNum - 1), lLogNo(lOpeLogNum - 1), lLogNoSerial(lOpeLogNum - 1), lConfigSerial(lOpeLogNum - 1), lDataNo(lOpeLogNum - 1)
            ReDim sInputType(lOpeLogNum - 1), sOpeAction(lOpeLogNum - 1), sOpeActionShort(lOpeLogNum - 1), sUserName(lOpeLogNum - 1)
            For k As Integer = 0 To lOpeLogNum - 1
                userName.Value = ""
                DllDXPGetOpeLogInfo(lhandler, k, lLogNoSerial(k), lConfigSerial(k), lDataNo(k), lInput, lAction, userName.Value, lLogTime, lLogMsec)
                lLogNo(k) = k + 1
                DisplayTimeDXP(lLogTime, lLogMsec, , sOpeDate(k), , sOpeTime(k))
                sInputType(k) = fkt_DXPEntryType(lInput)
                sOpeAction(k) = fkt_DXPCodeName(arOpeAction, lAction, "unknown")
                sOpeActionShort(k) = fkt_DXPCodeName(arOpeActionShort, lAction)
                sUserName(k) = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the file's signature, the last one given (a single-signature form of
    ''' DXADVGetSignEx): its level, user, status ("Unsigned", "Pass", "Fail" or "unknown"), comment,
    ''' date and time (without milliseconds) and how it was given (sSignHard, as fkt_DXPEntryType:
    ''' "Key entry" on the recorder, "Communication entry" from a PC). A file without signature
    ''' leaves the outputs as they were.
    ''' </summary>
    Friend Sub DXPGetSignData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lSignLevelNo As Integer, ByRef sSignUserName As String, ByRef sSignSts As String, ByRef sSignComment As String, ByRef sDate As String, ByRef sTime As String, ByRef sSignHard As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetSignData").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim lStatus, lSignTime, lSignMsec, lAction As Integer
        Try
            If lHandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            userName.Value = ""
            comment.Value = ""
            If DllDXPGetSignData(lhandler, lSignLevelNo, lStatus, userName.Value, comment.Value, lSignTime, lSignMsec, lAction) = 0 Then
                sSignUserName = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
                sSignSts = fkt_DXPCodeName(arSignStatus, lStatus + 1, "unknown")
                sSignComment = Trim(fkt_StrFilter(comment.Value, sTextChars, True))
                DisplayTimeDXP(lSignTime, lSignMsec, , sDate, , sTime)
                sSignHard = fkt_DXPEntryType(lAction)
            End If
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Fills one entry per display group, as DXADVGetGroupInfo: its name, its channel count and its
    ''' channel numbers each followed by a comma, e.g. "1,2,".
    ''' </summary>
    Friend Sub DXPGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetGroupInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim lGroupNum, lChNum, lChIndex As Integer
        Try
            If lhandle = 0 Then DllDXPopenReadFile(sFileName, fileType, lhandler)
            DllDXPGetGroupNum(lhandler, lGroupNum)
            For j As Integer = 0 To lGroupNum - 1
                ReDim Preserve arGroupName(j)
                ReDim Preserve arGroupChannelCount(j)
                ReDim Preserve arGroupChannel(j)
                groupName.Value = ""
                DllDXPGetGroupInfo(lhandler, j, groupName.Value, lChNum)
                arGroupName(j) = fkt_StrFilter(groupName.Value, sTextChars, True)
                arGroupChannelCount(j) = lChNum
                arGroupChannel(j) = ""
                For k As Integer = 0 To lChNum - 1
                    DllDXPGetGroupChannel(lhandler, j, k, lChIndex)
                    arGroupChannel(j) &= fkt_DXPChannel(lhandler, lChIndex) & ","
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXPcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the recorder's login users into the arrays, one entry each: name, user ID and
    ''' password, as DXAdvGetUserInfo. Opens and closes the file itself. True when users were read;
    ''' False when the file has none or reading failed (logged).
    ''' </summary>
    Friend Function DXPGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXPFileAccess.DXPGetUserInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lUserNum As Integer
        Dim userID As New VB6.FixedLengthString(20), userPW As New VB6.FixedLengthString(20)
        Try
            DllDXPopenReadFile(sFileName, fileType, lhandler)
            DllDXPGetUserNum(lhandler, lUserNum)
            ReDim sUserName(lUserNum - 1), sUserID(lUserNum - 1), sUserPW(lUserNum - 1)
            For k As Integer = 0 To lUserNum - 1
                userName.Value = ""
                userID.Value = ""
                userPW.Value = ""
                DllDXPGetUserInfo(lhandler, k, userName.Value, userID.Value, userPW.Value)
                sUserName(k) = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
                sUserID(k) = Trim(fkt_StrFilter(userID.Value, sTextChars, True))
                sUserPW(k) = Trim(fkt_StrFilter(userPW.Value))
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            lUserNum = 0
        End Try
        DllDXPcloseReadFile(lhandler)
        Return lUserNum > 0
    End Function

    ''' <summary>
    ''' Converts a recorder time in seconds and a separate millisecond value into text, as
    ''' DisplayTimeDXA, through this library's calendar split: sTimeMsec "007", sTimeEasy the long
    ''' time, sTime that plus "." and the milliseconds, sDateTime date and time. The returned Date
    ''' has whole seconds.
    ''' </summary>
    Friend Function DisplayTimeDXP(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Date
        Dim dateYY, dateMM, dateDD, hourHH, minuteMM, secSS As Integer
        DllDXPtoDateTime(timeSec, dateYY, dateMM, dateDD, hourHH, minuteMM, secSS)
        Dim d As New Date(dateYY, dateMM, dateDD, hourHH, minuteMM, secSS)
        sDate = d.ToShortDateString
        sTimeMsec = timemsec.ToString("000")
        sTimeEasy = d.ToLongTimeString
        sTime = sTimeEasy & "." & sTimeMsec
        sDateTime = sDate & " " & sTime
        Return d
    End Function

End Module
