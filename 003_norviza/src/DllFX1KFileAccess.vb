Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

''' <summary>
''' Reads the files of the FX1K recorders (FX1K, FX2K, FX3K) through their file-access library
''' DllFX1KFileAccess. Their DAD and DAE files have the shape of the DX Advanced ones, so the
''' library has the entry points of DllDXADVFileAccess, and each member answers as its DXADV twin.
''' cls_data hands a DX Advanced file to these members when FX1KDeviceTypIfFX1k finds an FX1K
''' device in it. Every reader takes a handle: 0 means the member opens the file itself and closes
''' it before returning, while any other handle belongs to the caller and stays open.
''' </summary>
Module DllFX1KFileAccess

#Region "DLL Functions"

    Friend Declare Function DllFX1KOpenReadFile Lib "DllFX1KFileAccess" (ByVal Filename As String, ByRef Handle As Integer) As Integer
    Friend Declare Sub DllFX1KCloseFile Lib "DllFX1KFileAccess" (ByRef Handle As Integer)
    ''' <summary>
    ''' Text outputs are ByVal Strings, as in DllDXADVFileAccess: a char buffer of the string's length
    ''' that the library fills (callers pass FixedLengthString.Value). Data outputs take the first
    ''' element of the caller's array; the library writes num values from there.
    ''' </summary>
    Friend Declare Function DllFX1KGetCnctInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, ByRef startDataNo As DXADVInt64, ByRef endDataNo As DXADVInt64, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef fileType As Integer, ByRef timeChangeCnt As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer, ByRef guid As Byte, ByRef fileNo As Integer) As Integer
    Friend Declare Function DllFX1KGetFileInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal deviceType As String, ByVal fileMessage As String, ByRef crcStatus As Integer, ByRef blockNum As Integer) As Integer
    Friend Declare Function DllFX1KGetSampleDataInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trigmsec As Integer, ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, ByRef alarmEventNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    Friend Declare Function DllFX1KGetChannelNumInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef extChNum As Integer) As Integer
    Friend Declare Function DllFX1KGetChannelInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal chname As String, ByVal tag As String, ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    Friend Declare Function DllFX1KGetShortData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Short, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllFX1KGetLongData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Integer, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllFX1KGetAlarmData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal num As Integer, ByRef data As Byte) As Integer
    Friend Declare Function DllFX1KGetAlarmEventData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef chIndex As Integer, ByRef scanDataNo As Integer, ByRef alarmTime As Integer, ByRef alarmmsec As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef action As Integer) As Integer
    Friend Declare Function DllFX1KGetMessageNum Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllFX1KGetMessage Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, ByVal msgStr As String, ByRef action As Integer, ByRef writeGroup As DXADVInt64, ByRef msgTime As Integer, ByRef msgmsec As Integer, ByRef actTime As Integer, ByRef actmsec As Integer) As Integer
    Friend Declare Function DllFX1KGetBatchInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
    Friend Declare Function DllFX1KGetBatchNames Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
    Friend Declare Function DllFX1KGetBatchComment Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef cmtTime As Integer, ByRef cmtmsec As Integer, ByVal userName As String, ByVal comment As String) As Integer
    Friend Declare Function DllFX1KGetBatchDescriptionNum Lib "DllFX1KFileAccess" (ByVal Handle As Integer) As Integer
    Friend Declare Function DllFX1KGetBatchDescription Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal title As String, ByVal text As String) As Integer
    Friend Declare Function DllFX1KGetGroupNum Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllFX1KGetGroupInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal groupName As String, ByRef chNum As Integer) As Integer
    Friend Declare Function DllFX1KGetGroupChannel Lib "DllFX1KFileAccess" (ByVal Handle As Integer, ByVal groupIndex As Integer, ByVal chIdxInGrp As Integer, ByRef chIndex As Integer) As Integer

#End Region

#Region "Variables"

    ''' <summary>
    ''' Buffers and outputs shared by the members of this module, as in DllDXADVFileAccess: each
    ''' call of the library overwrites what the previous call left.
    ''' </summary>
    Private serialNo, deviceType, comment, userName, msgStr, startUser, stopUser, batchName, title, text, groupName, chname, tag, Unit As VB6.FixedLengthString
    Private GUID() As Byte
    Private startDataNo, endDataNo As DXADVInt64
    Private startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, FileNo As Integer
    Private chType, dataType, decPnt, Color, yAxis, linScl, logMin, logMax As Integer
    Private min, max As Double

#End Region

    ''' <summary>
    ''' The module creates its buffers before any of its members is used.
    ''' </summary>
    Sub New()
        sub_FX1KClearValues()
    End Sub

    ''' <summary>
    ''' Creates the shared text buffers, empty, with the sizes the library writes into them: serial
    ''' number, device type, user names and group name 20, file message, comments, message and
    ''' description text 50, batch name and description title 32, channel name 16, tag 32, unit 8;
    ''' and the 16-byte GUID buffer.
    ''' </summary>
    Friend Sub sub_FX1KClearValues()
        serialNo = New VB6.FixedLengthString(20) : deviceType = New VB6.FixedLengthString(20) : groupName = New VB6.FixedLengthString(20)
        startUser = New VB6.FixedLengthString(20) : stopUser = New VB6.FixedLengthString(20) : userName = New VB6.FixedLengthString(20)
        comment = New VB6.FixedLengthString(50) : msgStr = New VB6.FixedLengthString(50) : text = New VB6.FixedLengthString(50)
        batchName = New VB6.FixedLengthString(32) : title = New VB6.FixedLengthString(32)
        chname = New VB6.FixedLengthString(16) : tag = New VB6.FixedLengthString(32) : Unit = New VB6.FixedLengthString(8)
        GUID = New Byte(15) {}
    End Sub

    ''' <summary>
    ''' The characters the readers keep of a text the library returns.
    ''' </summary>
    Private Function fkt_FX1KText(ByVal buffer As VB6.FixedLengthString) As String
        Return fkt_StrFilter(buffer.Value, DllDXADVFileAccess.sTextChars, True)
    End Function

    ''' <summary>
    ''' Reads the connection info of an open file (serial number, start and end, file type, time
    ''' change count, start and end factors, file number) into the module's fields.
    ''' </summary>
    Private Sub sub_FX1KReadCnctInfo(ByVal lhandler As Integer)
        DllFX1KGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
    End Sub

    ''' <summary>
    ''' Reads the device type, file message, CRC status and block count of an open file.
    ''' </summary>
    Private Sub sub_FX1KReadFileInfo(ByVal lhandler As Integer, ByRef sDeviceType As String, ByRef sFileMessage As String, ByRef lCRCStatus As Integer, ByRef lBlockNum As Integer)
        deviceType.Value = ""
        comment.Value = ""
        DllFX1KGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lBlockNum)
        sDeviceType = fkt_FX1KText(deviceType)
        sFileMessage = fkt_FX1KText(comment)
    End Sub

    ''' <summary>
    ''' Reads channel lChIndex of an open file into the module's fields, tag and unit cleared first
    ''' (so that a field the library leaves unwritten cannot carry over), and returns its name.
    ''' </summary>
    Private Function fkt_FX1KReadChannel(ByVal lhandler As Integer, ByVal lChIndex As Integer) As String
        tag.Value = ""
        Unit.Value = ""
        DllFX1KGetChannelInfo(lhandler, lChIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
        Return fkt_FX1KText(chname)
    End Function

    ''' <summary>
    ''' The channel number in a channel name: the value of its digits, so "CH012" gives 12.
    ''' </summary>
    Private Function fkt_FX1KChannelNo(ByVal sChannelName As String) As Integer
        Return CInt(Val(fkt_StrFilter(sChannelName, "0123456789", True)))
    End Function

    ''' <summary>
    ''' True when the file comes from an FX1K-family recorder: its device type (FX1012, ...), read
    ''' from the file into sDeviceType with the file message and the CRC status, starts with "FX".
    ''' With lhandle 0 the file is opened and closed here. Every other file, and one that cannot be
    ''' opened or read, gives False; nothing is thrown, since cls_data asks this before every DX
    ''' Advanced call.
    ''' </summary>
    Friend Function FX1KDeviceTypIfFX1k(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sDeviceType As String = "", Optional ByRef sFileMessage As String = "", Optional ByRef lCRCStatus As Integer = 0) As Boolean
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KDeviceTypIfFX1k").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lBlockNum As Integer
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 AndAlso DllFX1KOpenReadFile(sFileName, lhandler) <> 0 Then Return False
            sub_FX1KReadFileInfo(lhandler, sDeviceType, sFileMessage, lCRCStatus, lBlockNum)
            If lhandle = 0 Then DllFX1KCloseFile(lhandler)
            Return Left(sDeviceType, 2) = "FX"
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the header into display strings and counts, as DXADVGetInfo does: sFileType tells
    ''' display data (file type ending in hex 2) from event data (ending in 1); start, end and
    ''' trigger come as date, time with milliseconds, time and "date time.msec"; sSampleRate is the
    ''' interval in ms, sTimeCorrect the number of time changes, the conditions are the start and
    ''' end factors; started/stopped by and the users come from the batch info; lAlarmON counts the
    ''' alarm events that switch an alarm on, sGroupName joins the group names with " - " and
    ''' lChInGrpNum is the largest group. FX1K files hold no login users, so lUserInfo is 0. Errors
    ''' are logged; outputs set before keep their values.
    ''' </summary>
    Friend Sub FX1KGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lTotalNum, lTrigTime, lTrigMsec, lInterval, lChannelNum, lChIndex, lScanNo, lAlarmTime, lAlarmMsec, lLevel, lAlarmType, lAction As Integer
        Dim s As String = "", sEndDate As String = "", sEndTimeMsec As String = ""
        Dim arGroupName() As String = Nothing, arGroupChannelCount() As Integer = Nothing
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            sSerialNo = fkt_FX1KText(serialNo)
            sFileType = fkt_FileTypeName(fileType)
            sub_FX1KReadFileInfo(lhandler, sDeviceType, sFileMessage, lCRCStatus, lBlockNum)
            DllFX1KGetChannelNumInfo(lhandler, lTotalNum, lMeasChannelCount, lMathChannelCount, lExtChannelCount)
            DllFX1KGetSampleDataInfo(lhandler, lTriggerNo, lTrigTime, lTrigMsec, lInterval, lValidDataCount, lChannelNum, lAlarmNum, lAlarmLevels)
            sSampleRate = lInterval.ToString
            sTimeCorrect = timeChangeCnt.ToString
            sStartingCond = startFactor.ToString
            sDividingCond = endFactor.ToString
            DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(startTime, startmsec, Nothing, 0, timeChangeCnt, sStartDate, sStartTimeMsec, sStartTimeEasy)
            sStartTime = sStartDate & " " & sStartTimeMsec
            DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(endTime, endmsec, Nothing, 0, timeChangeCnt, sEndDate, sEndTimeMsec, sEndTimeEasy)
            sEndTime = sEndDate & " " & sEndTimeMsec
            DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lTrigTime, lTrigMsec, Nothing, 0, timeChangeCnt, sTriggerDate, sTriggerTime)
            sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            FX1KGetBatchInfo(lhandler, sFileName, 0, s, 0, s, s, s, s, sStartedBy, sStartUser, sStoppedBy, sStopUser, s, s, s, s, s, s, s, s, s, s, s, s, s, s)
            lUserInfo = 0
            FX1KGetGroupInfo(lhandler, sFileName, arGroupName, arGroupChannelCount, Nothing)
            If arGroupName IsNot Nothing Then
                lGroupNum = arGroupName.Length
                lChInGrpNum = arGroupChannelCount.Max
                sGroupName = String.Join(" - ", arGroupName)
            End If
            DllFX1KGetMessageNum(lhandler, lEventNum)
            lAlarmON = 0
            For x As Integer = 0 To lAlarmNum - 1
                DllFX1KGetAlarmEventData(lhandler, x, lChIndex, lScanNo, lAlarmTime, lAlarmMsec, lLevel, lAlarmType, lAction)
                If lAction = 1 Then lAlarmON += 1
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the header through FX1KGetInfo (which opens and closes the file), lists it in the list
    ''' box, with "File damaged!" first when the CRC check failed, and returns the name/value pairs.
    ''' On error the debug text goes into the list box and Nothing comes back, as in
    ''' fkt_ReadDXADVFileInfo.
    ''' </summary>
    Friend Function fkt_ReadFX1KFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        Dim sbDebug As New StringBuilder
        sbDebug.Append("DllFX1KFileAccess.fkt_ReadFX1KFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        Try
            Dim lhandler As Integer
            If DllFX1KOpenReadFile(sFileName, lhandler) <> 0 Then Throw New IO.IOException("DllFX1KOpenReadFile cannot read " & sFileName)
            DllFX1KCloseFile(lhandler)
            Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels As Integer
            Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy As String
            FX1KGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy)
            Dim arData(,) As String = {{"sFileType", sFileType}, {"sDeviceType", sDeviceType}, {"sSerialNo", sSerialNo}, {"sFileMessage", sFileMessage},
                                       {"lMeasChannelCount", lMeasChannelCount}, {"lMathChannelCount", lMathChannelCount}, {"lExtChannelCount", lExtChannelCount},
                                       {"sSampleRate", sSampleRate}, {"lValidDataCount", lValidDataCount}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime},
                                       {"sStartTimeEasy", sStartTimeEasy}, {"sEndTimeEasy", sEndTimeEasy}, {"sTriggerDateTime", sTriggerDateTime},
                                       {"sTimeCorrect", sTimeCorrect}, {"sStartedBy", sStartedBy & " " & sStartUser}, {"sStoppedBy", sStoppedBy & " " & sStopUser},
                                       {"sGroupName", sGroupName}, {"lAlarmNum", lAlarmNum}, {"lEventNum", lEventNum}}
            Dim arLabel() As String = {"File Type", "Device Type", "Serial No", "File Message", "Meas. Ch. Count", "Math Ch. Count", "Ext. Ch. Count",
                                       "Sampling Int.", "Data Count", "Start Time", "End Time", "", "", "Trigger", "Time Correct.", "Started by", "Stopped by",
                                       "Group Name", "Alarm Num.", "Event Num."}
            Return fkt_ShowFileInfo(obj_lstview, lCRCStatus, arLabel, arData)
        Catch ex As Exception
            Return fkt_ShowFileInfoError(obj_lstview, sbDebug, ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills the report tags from the header, as DXADVGetFileElements does: ti_F the file message,
    ''' ti_R the device type, ti_S the serial number, ti_C the file number, the date and time tags
    ''' from the start time, ti_1 to ti_36 the group names and, of an active batch, ti_B its name,
    ''' ti_L to ti_LLLL its lot number and ti_C1 to ti_C3 its three comments. Returns the two-column
    ''' array of tag name and value; after an error only the ti_O and ti_B pairs.
    ''' </summary>
    Friend Function FX1KGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetFileElements").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lCRCStatus, lBlockNum, lBatchFlag, lLotNo As Integer
        Dim dtStart As Date
        Dim s As String = "", sBatchName As String = "", sComment1 As String = "", sComment2 As String = "", sComment3 As String = ""
        Dim arGroupName() As String = Nothing
        Try
            sub_clearFormatTags()
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            sub_FX1KReadFileInfo(lhandler, ti_R, ti_F, lCRCStatus, lBlockNum)
            ti_S = fkt_FX1KText(serialNo)
            ti_C = FileNo.ToString
            DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dtStart, 0, timeChangeCnt)
            FX1KGetGroupInfo(lhandler, sFileName, arGroupName, Nothing, Nothing)
            FX1KGetBatchInfo(lhandler, sFileName, lBatchFlag, sBatchName, lLotNo, s, sComment1, sComment2, sComment3, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s)
            sub_SetFormatTags(dtStart.Year, dtStart.Month, dtStart.Day, dtStart.Hour, dtStart.Minute, dtStart.Second, arGroupName, lBatchFlag, sBatchName, lLotNo, sComment1, sComment2, sComment3)
            If lhandle = 0 Then DllFX1KCloseFile(lhandler)
            Return fkt_FormatTags()
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            If lhandle = 0 Then DllFX1KCloseFile(lhandler)
            Return {{"ti_O", ""}, {"ti_B", ti_B}}
        End Try
    End Function

    ''' <summary>
    ''' The batch info, as DXADVGetBatchInfo gives it: start and stop action ([KEY], [REMOTE],
    ''' [COMMUNICATION], [EVENT], [SYSTEM IN], else "[UNKNOWN-code]") and user; with a valid batch
    ''' also name, lot number, the three comments with user and time, and the descriptions, of which
    ''' the first eight reach sBatchText1 to 8 and the first title sBatchApplication. The returned
    ''' list holds three comment rows (numbered 1 to 3) and one row per description (numbered from
    ''' 1); it stays empty without a valid batch. Errors are logged and the rows built so far come
    ''' back.
    ''' </summary>
    Friend Function FX1KGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetBatchInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim llistdata As New List(Of cls_ListBatchData)
        Dim lhandler, lStartAction, lStopAction, lValidFlag, lLotNoDigit, lCmtTime, lCmtMsec As Integer
        Dim dtComment As Date
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            DllFX1KGetBatchInfo(lhandler, lStartAction, lStopAction, startUser.Value, stopUser.Value, lValidFlag)
            sBatchStartUser = fkt_FX1KText(startUser)
            sBatchstartAction = fkt_FX1KAction(lStartAction)
            sBatchStopUser = fkt_FX1KText(stopUser)
            sBatchstopAction = fkt_FX1KAction(lStopAction)
            lBatchFlag = lValidFlag
            If lValidFlag <> 0 Then
                DllFX1KGetBatchNames(lhandler, batchName.Value, lBatchNo, lLotNoDigit)
                sBatchName = fkt_FX1KText(batchName)
                For lCommentNo As Integer = 0 To 2
                    comment.Value = ""
                    userName.Value = ""
                    DllFX1KGetBatchComment(lhandler, lCommentNo, lCmtTime, lCmtMsec, userName.Value, comment.Value)
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = lLotNoDigit, .sBatchName = sBatchName, .lBatchCommentNo = lCommentNo + 1,
                                                              .sbatchCoomentUser = fkt_FX1KText(userName), .lBatchCommentTimeInSec = lCmtTime, .lBatchCommentTimeInMSec = lCmtMsec,
                                                              .sBatchComment = fkt_FX1KText(comment), .sbatchText = "", .sBatchTextTitel = ""}
                    DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lCmtTime, lCmtMsec, dtComment, 0, timeChangeCnt, ldata.sBatchCommentDate, "", ldata.sBatchCommentTime)
                    llistdata.Add(ldata)
                    Select Case lCommentNo
                        Case 0
                            sBatchComment1 = ldata.sBatchComment : sBatchCMMTusername1 = ldata.sbatchCoomentUser : sBatchCMMTTime1 = dtComment.ToString
                        Case 1
                            sBatchComment2 = ldata.sBatchComment : sBatchCMMTusername2 = ldata.sbatchCoomentUser : sBatchCMMTTime2 = dtComment.ToString
                        Case 2
                            sBatchComment3 = ldata.sBatchComment : sBatchCMMTusername3 = ldata.sbatchCoomentUser : sBatchCMMTTime3 = dtComment.ToString
                    End Select
                Next
                For i As Integer = 0 To DllFX1KGetBatchDescriptionNum(lhandler) - 1
                    title.Value = ""
                    text.Value = ""
                    DllFX1KGetBatchDescription(lhandler, i, title.Value, text.Value)
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = lLotNoDigit, .sBatchName = sBatchName, .sbatchCoomentUser = "", .sBatchCommentDate = "",
                                                              .sBatchCommentTime = "", .sBatchComment = "", .lBatchTextNo = i + 1, .sbatchText = fkt_FX1KText(text), .sBatchTextTitel = fkt_FX1KText(title)}
                    llistdata.Add(ldata)
                    Select Case i
                        Case 0
                            sBatchText1 = ldata.sbatchText : sBatchApplication = ldata.sBatchTextTitel
                        Case 1 : sBatchText2 = ldata.sbatchText
                        Case 2 : sBatchText3 = ldata.sbatchText
                        Case 3 : sBatchText4 = ldata.sbatchText
                        Case 4 : sBatchText5 = ldata.sbatchText
                        Case 5 : sBatchText6 = ldata.sbatchText
                        Case 6 : sBatchText7 = ldata.sbatchText
                        Case 7 : sBatchText8 = ldata.sbatchText
                    End Select
                Next
            End If
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
        Return llistdata
    End Function

    ''' <summary>
    ''' How a batch was started or stopped: codes 1 to 5 have fixed labels, any other code keeps its
    ''' number, so 7 becomes "[UNKNOWN-7]".
    ''' </summary>
    Private Function fkt_FX1KAction(ByVal lAction As Integer) As String
        If lAction >= 1 AndAlso lAction <= 5 Then Return {"[KEY]", "[REMOTE]", "[COMMUNICATION]", "[EVENT]", "[SYSTEM IN]"}(lAction - 1)
        Return "[UNKNOWN-" & CStr(lAction) & "]"
    End Function

    ''' <summary>
    ''' One channel's settings, as DXADVGetChDataInfo gives them; the channel number is the value of
    ''' the digits of its name. The error is logged, and the outputs not yet set keep the caller's
    ''' values.
    ''' </summary>
    Friend Sub FX1KGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetChDataInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sChannelName = fkt_FX1KReadChannel(lhandler, chIndex)
            iChannelNo = CShort(fkt_FX1KChannelNo(sChannelName))
            sChannelTag = fkt_FX1KText(tag)
            sChannelUnit = fkt_FX1KText(Unit)
            lChannelType = chType
            lChannelDecPoint = decPnt
            dChannelMin = min
            dChannelMax = max
            lChannelColor = Color
            lChannelyAxis = yAxis
            lChannellinScl = linScl
            lChannellogMin = logMin
            lChannellogMax = logMax
            lChannelDataType = dataType
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
    End Sub

    ''' <summary>
    ''' One entry per channel, indexes 0 to measured plus math plus external minus one, as
    ''' DXADVGetChDataInfoEx gives them: a blank tag falls back to the channel name, and the tag
    ''' comment is the tag. Errors are logged and the channels read so far come back.
    ''' </summary>
    Friend Function FX1KGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetChDataInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim llistchData As New List(Of cls_ListChannelInfo)
        Dim lhandler As Integer = lhandle
        Dim lTotalNum, lMeasNum, lMathNum, lExtNum As Integer
        Try
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            DllFX1KGetChannelNumInfo(lhandler, lTotalNum, lMeasNum, lMathNum, lExtNum)
            For lChIndex As Integer = 0 To lMeasNum + lMathNum + lExtNum - 1
                Dim lchannelInfo As New cls_ListChannelInfo
                With lchannelInfo
                    .sChannelName = fkt_FX1KReadChannel(lhandler, lChIndex)
                    .iChannelNo = fkt_FX1KChannelNo(.sChannelName)
                    .sChannelTag = fkt_FX1KText(tag)
                    If .sChannelTag.Trim.Length = 0 Then .sChannelTag = .sChannelName
                    .sChannelTagComment = .sChannelTag
                    .sChannelUnit = fkt_FX1KText(Unit)
                    .iChannelType = chType
                    .iChannelDataType = dataType
                    .iChannelDecPoint = decPnt
                    .dChannelMin = min
                    .dChannelMax = max
                    .iChannelColor = Color
                    .iChannellogMin = logMin
                    .iChannellogMax = logMax
                    .iChannellinScl = linScl
                    .iChannelyAxis = yAxis
                End With
                llistchData.Add(lchannelInfo)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
        Return llistchData
    End Function

    ''' <summary>
    ''' Reads alarm event alarmNo (0-based) through FX1KGetAlarmInfoEx, as DXADVGetAlarmInfo does;
    ''' sAlarmStartTime is the time with milliseconds. An alarm number outside the file's alarms
    ''' leaves the outputs as they were.
    ''' </summary>
    Friend Sub FX1KGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)
        Dim lstAlarms As List(Of cls_ListAlarmValues) = FX1KGetAlarmInfoEx(lhandle, sFileName, False)
        If alarmNo < 0 OrElse alarmNo >= lstAlarms.Count Then Exit Sub
        With lstAlarms(alarmNo)
            lAlarmChannelNo = .lAlarmChannelNo
            lAlarmStartNo = .lAlarmStartNo
            sAlarmStartDate = .sAlarmStartDate
            sAlarmStartTime = .sAlarmStartTimeWithMsec
            sAlarmType = .sAlarmType
            sAlarmTypeShort = .sAlarmTypeShort
            lAlarmLevel = .lAlarmLevel
            sAlarmAction = .sAlarmAction
        End With
    End Sub

    ''' <summary>
    ''' One entry per alarm event, as DXADVGetAlarmInfoEx gives them: the channel name and number of
    ''' the alarm's own channel; level flags 1, 2, 4, 8 give levels 1 to 4 and flag 16 gives 1234,
    ''' any other 0; types 0 to 8 have names and short names, others stay empty; actions 1 ON, 2 OFF,
    ''' 3 ACK, others UNKNOWN; start and end are the time of the event. bDemoVersion (True unless
    ''' the caller passes False) masks the texts of every fifth entry from the first with "DEMO".
    ''' Errors are logged and the entries read so far come back.
    ''' </summary>
    Friend Function FX1KGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetAlarmInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstAlarms As New List(Of cls_ListAlarmValues)
        Dim arType() As String = {"OFF", "Absolute value High", "Absolute value Low", "Difference High", "Difference Low", "Rate of change High", "Rate of change Low", "Delay High", "Delay Low"}
        Dim arTypeShort() As String = {"O", "H", "L", "dH", "dL", "rH", "rL", "tH", "tL"}
        Dim lhandler, lTrigIdx, lTrigTime, lTrigMsec, lInterval, lDataNum, lChannelNum, lAlarmNum, lAlarmLevels As Integer
        Dim lChIndex, lScanNo, lAlarmTime, lAlarmMsec, lLevel, lAlarmType, lAction As Integer
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            DllFX1KGetSampleDataInfo(lhandler, lTrigIdx, lTrigTime, lTrigMsec, lInterval, lDataNum, lChannelNum, lAlarmNum, lAlarmLevels)
            For x As Integer = 0 To lAlarmNum - 1
                DllFX1KGetAlarmEventData(lhandler, x, lChIndex, lScanNo, lAlarmTime, lAlarmMsec, lLevel, lAlarmType, lAction)
                Dim ListAlarmValue As New cls_ListAlarmValues
                With ListAlarmValue
                    .sAlarmChannelName = fkt_FX1KReadChannel(lhandler, lChIndex)
                    .lAlarmChannelNo = fkt_FX1KChannelNo(.sAlarmChannelName)
                    .lAlarmLevel = If(lLevel = 16, 1234, Array.IndexOf({1, 2, 4, 8}, lLevel) + 1)
                    .lAlarmStartNo = lScanNo
                    DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lAlarmTime, lAlarmMsec, Nothing, 0, timeChangeCnt, .sAlarmStartDate, .sAlarmStartTimeWithMsec, .sAlarmStartTime, "", "", .lAlarmStartTimeInSec)
                    .sAlarmEndDate = .sAlarmStartDate
                    .sAlarmEndTimeWithMsec = .sAlarmStartTimeWithMsec
                    .sAlarmEndTime = .sAlarmStartTime
                    .lAlarmEndTimeInSec = .lAlarmStartTimeInSec
                    .sAlarmType = If(lAlarmType >= 0 AndAlso lAlarmType <= 8, arType(lAlarmType), "")
                    .sAlarmTypeShort = If(lAlarmType >= 0 AndAlso lAlarmType <= 8, arTypeShort(lAlarmType), "")
                    .sAlarmAction = If(lAction >= 1 AndAlso lAction <= 3, {"ON", "OFF", "ACK"}(lAction - 1), "UNKNOWN")
                    If bDemoVersion AndAlso x Mod 5 = 0 Then
                        .sAlarmAction = "DEMO" : .sAlarmChannelName = "DEMO" : .sAlarmType = "DEMO" : .sAlarmTypeShort = "DEMO"
                        .sAlarmStartDate = "DEMO" : .sAlarmStartTime = "DEMO" : .sAlarmEndDate = "DEMO" : .sAlarmEndTime = "DEMO"
                    End If
                End With
                lstAlarms.Add(ListAlarmValue)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
        Return lstAlarms
    End Function

    ''' <summary>
    ''' Reads message EventNo (0-based) through FX1KGetEventInfoEx, with the fields of
    ''' DXADVGetEventInfo: sEventTime without and sEventActTime with milliseconds, sEventDataType how
    ''' the message was entered; sEventActDataType is left as it is. A number outside the file's
    ''' messages leaves the outputs as they were.
    ''' </summary>
    Friend Sub FX1KGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)
        Dim lstEvents As List(Of cls_ListEvents) = FX1KGetEventInfoEx(lhandle, sFileName, False)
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
            sEventActDate = .sEventActDate
            sEventActTime = .sEventActTime
        End With
    End Sub

    ''' <summary>
    ''' One entry per stored message, in index order, as DXADVGetEventInfoEx gives them: the
    ''' message number from 1, how it was entered (actions 0 and 1 "Key entry", 2 "Remote entry", 3
    ''' "Communication entry", 4 "Event entry", others "unknown"), its time and the time it was
    ''' written, all in group "ALL". As in the twin, bDemoVersion masks nothing. Errors are logged and
    ''' the entries read so far come back.
    ''' </summary>
    Friend Function FX1KGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetEventInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstEvents As New List(Of cls_ListEvents)
        Dim lhandler, lMessageNum, lDataIdx, lMsgNo, lAction, lMsgTime, lMsgMsec, lActTime, lActMsec As Integer
        Dim writeGroup As DXADVInt64
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            DllFX1KGetMessageNum(lhandler, lMessageNum)
            For x As Integer = 0 To lMessageNum - 1
                userName.Value = ""
                msgStr.Value = ""
                DllFX1KGetMessage(lhandler, x, lDataIdx, userName.Value, lMsgNo, msgStr.Value, lAction, writeGroup, lMsgTime, lMsgMsec, lActTime, lActMsec)
                Dim EventListObject As New cls_ListEvents
                With EventListObject
                    .EventNo = x
                    .lEventScanNo = lDataIdx
                    .lEventMessageNo = lMsgNo + 1
                    .sEventStr = Trim(fkt_FX1KText(msgStr))
                    .sEventUser = Trim(fkt_FX1KText(userName))
                    .lEventUserInfo = lAction
                    .sEventActDataType = If(lAction >= 0 AndAlso lAction <= 4, {"Key entry", "Key entry", "Remote entry", "Communication entry", "Event entry"}(lAction), "unknown")
                    DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lMsgTime, lMsgMsec, Nothing, 0, timeChangeCnt, .sEventDate, .sEventTimeWithMsec, .sEventTime)
                    .lTimeInSec = lMsgTime
                    .lTimeInMSec = lMsgTime * 1000L + lMsgMsec
                    DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lActTime, lActMsec, Nothing, 0, timeChangeCnt, .sEventActDate, .sEventActTime)
                    .lEventGroupID = 0
                    .sEventGroupName = "ALL"
                End With
                lstEvents.Add(EventListObject)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
        Return lstEvents
    End Function

    ''' <summary>
    ''' The raw min (lMinMax 0) or max (1) values of lNum samples of channel lChIndex from the first
    ''' on: short data for data type 0, long data for any other.
    ''' </summary>
    Private Function fkt_FX1KReadRaw(ByVal lhandler As Integer, ByVal lChIndex As Integer, ByVal lMinMax As Integer, ByVal lNum As Integer, ByVal lDataType As Integer) As Double()
        Dim lTime, lMsec As Integer
        Dim arShort(lNum) As Short, arLong(lNum) As Integer
        If lDataType = 0 Then
            DllFX1KGetShortData(lhandler, lChIndex, 0, lMinMax, lNum, arShort(0), lTime, lMsec)
            Return Array.ConvertAll(arShort, Function(v) CDbl(v))
        End If
        DllFX1KGetLongData(lhandler, lChIndex, 0, lMinMax, lNum, arLong(0), lTime, lMsec)
        Return Array.ConvertAll(arLong, Function(v) CDbl(v))
    End Function

    ''' <summary>
    ''' Fills the caller's arrays as DXADVGetMeasData does: per channel 1 to UBound(sChIndex) - 1
    ''' (file index one lower) row 0 of dDatamin and dDatamax gets the channel number of sChIndex,
    ''' rows 1 to iValidNum the min and, unless bEventFile, the max values (short data of scaling
    ''' flag 4 or 5 as 10 ^ (raw / 1000)), then divided by 10 ^ iDecPoint (AddDecimal, rows 1 to
    ''' iValidNum), and sDataAlarmStatus the alarm bytes. The times 0 to iValidNum - 1 step from the
    ''' caller's start: sTime(0) the milliseconds of the day, sTimeEasy(0) its date, sTimeMsec(0)
    ''' the step in ms. Errors are logged.
    ''' </summary>
    Friend Sub FX1KGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetMeasData").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lDiffMsec, lTimeInMsec As Integer
        Dim sStartTimeEasy As String
        Try
            sStartTimeEasy = sTimeEasy(0)
            lDiffMsec = CInt(sTimeMsec(0).Replace(gl_sDecSeparator, ""))
            lTimeInMsec = CInt(sTime(0))
            Dim bAlarm(iValidNum) As Byte
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            For lCh As Integer = 1 To UBound(sChIndex) - 1
                For lMinMax As Integer = 0 To If(bEventFile, 0, 1)
                    Dim dData(,) As Double = If(lMinMax = 0, dDatamin, dDatamax)
                    Dim arRaw() As Double = fkt_FX1KReadRaw(lhandler, lCh - 1, lMinMax, iValidNum, lChannelDataType(lCh))
                    Dim bLog As Boolean = lChannelDataType(lCh) = 0 AndAlso (lArrayLinearScaleFlag(lCh) = 4 Or lArrayLinearScaleFlag(lCh) = 5)
                    For i As Integer = 0 To iValidNum - 1
                        dData(i + 1, lCh) = If(bLog, 10 ^ (arRaw(i) / 1000), arRaw(i))
                    Next
                Next
                DllFX1KGetAlarmData(lhandler, lCh - 1, 0, iValidNum, bAlarm(0))
                For i As Integer = 0 To iValidNum - 1
                    sDataAlarmStatus(i + 1, lCh) = bAlarm(i)
                Next
                dDatamin(0, lCh) = Val(sChIndex(lCh))
                dDatamax(0, lCh) = Val(sChIndex(lCh))
            Next
            For i As Integer = 0 To iValidNum - 1
                If i > 0 Then lTimeInMsec += lDiffMsec
                DllDXFileAccess.fkt_MsecToTime(lTimeInMsec, sStartTimeEasy, sDate(i), sTime(i), sTimeEasy(i), sTimeMsec(i), "")
            Next
            For lCount As Integer = 0 To iValidNum - 1
                For lCh As Integer = 1 To UBound(sChIndex) - 1
                    dDatamin(lCount + 1, lCh) = AddDecimal(dDatamin(lCount + 1, lCh), iDecPoint(lCh))
                    If Not bEventFile Then dDatamax(lCount + 1, lCh) = AddDecimal(dDatamax(lCount + 1, lCh), iDecPoint(lCh))
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
    End Sub

    ''' <summary>
    ''' Raw values of the channel read last (the module's fields) in its unit, as
    ''' DXADVGetMeasDataEx scales them: short data of scaling kinds 4 and 5 hold the decimal
    ''' exponent times 1000, kind 3 is a log scale over the channel's span (fkt_logvalue); long data
    ''' and every other kind only shift the decimal point.
    ''' </summary>
    Private Function fkt_FX1KScale(ByVal arRaw() As Double) As Double()
        Return Array.ConvertAll(arRaw, Function(dRaw As Double) As Double
                                           If dataType = 0 AndAlso (linScl = 4 Or linScl = 5) Then Return 10 ^ (dRaw / 1000) / 10 ^ decPnt
                                           If dataType = 0 AndAlso linScl = 3 Then Return DllDXADVFileAccess.fkt_logvalue(dRaw / 10 ^ decPnt, logMax, logMin, min / 10 ^ decPnt, max / 10 ^ decPnt)
                                           Return dRaw / 10 ^ decPnt
                                       End Function)
    End Function

    ''' <summary>
    ''' Whether the channel numbered lChannelNo is read, as DXADVGetMeasDataEx selects: all without
    ''' lists, else those in sIncludeChannel, and all but those in sExcludeChannel when that list is
    ''' given (it wins over the include list). The lists hold plain numbers: "012" does not match 12.
    ''' </summary>
    Private Function fkt_FX1KSelected(ByVal lChannelNo As Integer, ByVal sIncludeChannel() As String, ByVal sExcludeChannel() As String) As Boolean
        If Not IsNothing(sExcludeChannel) Then Return Not clsConvert.ConvArray2ListObject(sExcludeChannel).Contains(lChannelNo.ToString)
        Return IsNothing(sIncludeChannel) OrElse clsConvert.ConvArray2ListObject(sIncludeChannel).Contains(lChannelNo.ToString)
    End Function

    ''' <summary>
    ''' One entry per selected channel and sample, ordered by channel and then by sample, as
    ''' DXADVGetMeasDataEx gives them: values scaled by fkt_FX1KScale, max equal to min for event
    ''' data (file type ending in hex 1), times read from the first selected channel, and sDate,
    ''' sTime, sTimeEasy and sTimeMsec resized and filled for the caller. bDemoVersion (True unless
    ''' the caller passes False) blanks samples 0, 5, 10 and so on. Errors are logged and the entries
    ''' built so far come back.
    ''' </summary>
    Friend Function FX1KGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetMeasDataEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstMeasurementValues As New List(Of cls_ListMeasurementValues)
        Dim lstChIndex As New List(Of Integer)
        Dim lhandler, lTrigIdx, lTrigTime, lTrigMsec, lInterval, lDataNum, lChannelNum, lAlarmNum, lAlarmLevels, lTotalNum, lMeasNum, lMathNum, lExtNum, lTime, lMsec As Integer
        Dim iShort As Short
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            sub_FX1KReadCnctInfo(lhandler)
            dy_sFileType = Hex(fileType)
            Dim bEventData As Boolean = Right(dy_sFileType, 1) = "1"
            DllFX1KGetSampleDataInfo(lhandler, lTrigIdx, lTrigTime, lTrigMsec, lInterval, lDataNum, lChannelNum, lAlarmNum, lAlarmLevels)
            DllFX1KGetChannelNumInfo(lhandler, lTotalNum, lMeasNum, lMathNum, lExtNum)
            For lChIndex As Integer = 0 To lMeasNum + lMathNum + Math.Max(lExtNum, 0) - 1
                If fkt_FX1KSelected(fkt_FX1KChannelNo(fkt_FX1KReadChannel(lhandler, lChIndex)), sIncludeChannel, sExcludeChannel) Then lstChIndex.Add(lChIndex)
            Next
            ReDim sDate(lDataNum), sTime(lDataNum), sTimeEasy(lDataNum), sTimeMsec(lDataNum)
            Dim sDateTime(lDataNum) As String, lTimeInSec(lDataNum) As Integer, lTimeInMSec(lDataNum) As Integer, bAlarm(lDataNum) As Byte
            For i As Integer = 0 To lDataNum - 1
                DllFX1KGetShortData(lhandler, lstChIndex(0), i, 0, 1, iShort, lTime, lMsec)
                DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lTime, lMsec, Nothing, 0, timeChangeCnt, sDate(i), sTime(i), sTimeEasy(i), sDateTime(i), sTimeMsec(i), lTimeInSec(i))
                lTimeInMSec(i) = lMsec
            Next
            For Each lChIndex As Integer In lstChIndex
                Dim sChannelName As String = fkt_FX1KReadChannel(lhandler, lChIndex)
                Dim arMin() As Double = fkt_FX1KScale(fkt_FX1KReadRaw(lhandler, lChIndex, 0, lDataNum, dataType))
                Dim arMax() As Double = If(bEventData, arMin, fkt_FX1KScale(fkt_FX1KReadRaw(lhandler, lChIndex, 1, lDataNum, dataType)))
                DllFX1KGetAlarmData(lhandler, lChIndex, 0, lDataNum, bAlarm(0))
                For i As Integer = 0 To lDataNum - 1
                    Dim oData As New cls_ListMeasurementValues With {.AlarmStatus = bAlarm(i), .Channel = fkt_FX1KChannelNo(sChannelName), .ChannelIndex = lChIndex, .ValueMin = arMin(i), .ValueMax = arMax(i),
                                                                     .DecPoint = decPnt, .lTimeInSec = lTimeInSec(i), .lTimeInMSec = lTimeInMSec(i), .MeasurementIndex = i,
                                                                     .sChannelName = sChannelName, .sChannelTAG = tag.Value, .sChannelTAGComment = tag.Value, .sChannelUnit = Unit.Value}
                    If bDemoVersion AndAlso i Mod 5 = 0 Then
                        oData.ValueMin = 0 : oData.ValueMax = 0 : oData.AlarmStatus = 0
                        sDate(i) = "DEMO" : sDateTime(i) = "DEMO" : sTime(i) = "DEMO" : sTimeEasy(i) = "DEMO"
                    End If
                    oData.sDate = sDate(i)
                    oData.sDateTime = sDateTime(i)
                    If sDateTime(i) <> "DEMO" Then oData.dtDateTime = Date.Parse(sDateTime(i))
                    oData.sTime = sTime(i)
                    oData.sTimeEasy = sTimeEasy(i)
                    oData.sTimeMsec = sTimeMsec(i)
                    lstMeasurementValues.Add(oData)
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
        Return lstMeasurementValues
    End Function

    ''' <summary>
    ''' Fills one entry per display group, as DXADVGetGroupInfo does: its name, its channel count and
    ''' its channel numbers each followed by a comma, e.g. "1,2,". Errors are logged; the arrays keep
    ''' the groups read so far.
    ''' </summary>
    Friend Sub FX1KGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllFX1KFileAccess.FX1KGetGroupInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lGroupNum, lChNum, lChIndex As Integer
        Try
            lhandler = CInt(lhandle)
            If lhandle = 0 Then DllFX1KOpenReadFile(sFileName, lhandler)
            DllFX1KGetGroupNum(lhandler, lGroupNum)
            For j As Integer = 0 To lGroupNum - 1
                ReDim Preserve arGroupName(j), arGroupChannelCount(j), arGroupChannel(j)
                groupName.Value = ""
                DllFX1KGetGroupInfo(lhandler, j, groupName.Value, lChNum)
                arGroupName(j) = fkt_FX1KText(groupName)
                arGroupChannelCount(j) = lChNum
                arGroupChannel(j) = ""
                For k As Integer = 0 To lChNum - 1
                    DllFX1KGetGroupChannel(lhandler, j, k, lChIndex)
                    arGroupChannel(j) &= fkt_FX1KChannelNo(fkt_FX1KReadChannel(lhandler, lChIndex)) & ","
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllFX1KCloseFile(lhandler)
    End Sub

End Module
