Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

''' <summary>
''' The DX readers (DEV and DDS files) on the DX recorders' file-access library, whose entry points
''' have the shape of the DX Advanced ones. The classic calls take the file name and open and close
''' the file themselves; the Ex and group calls take a handle (0: the file is opened and closed
''' here, any other handle is used as given and left open). Recorder times are split as in the DXADV
''' reader (ConvertRecorderTimeInSecToDateTime).
''' </summary>
Partial Module DllDXFileAccess

#Region "DLL Functions"

    ''' <summary>
    ''' Text outputs are ByVal Strings: a char buffer of the string's length that the library fills
    ''' and VB copies back (callers pass FixedLengthString.Value). Data outputs take the first
    ''' element of the caller's array; the library writes num values from there.
    ''' </summary>
    Friend Declare Function DllDXopenReadFile Lib "DllDXFileAccess" (ByVal FileName As String, ByRef handle As Integer) As Integer
    Friend Declare Sub DllDXcloseReadFile Lib "DllDXFileAccess" (ByRef handle As Integer)
    Friend Declare Function DllDXGetCnctInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, ByRef startDataNo As DXADVInt64, ByRef endDataNo As DXADVInt64, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef fileType As Integer, ByRef timeChangeCnt As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer, ByRef guid As Byte, ByRef fileNo As Integer) As Integer
    Friend Declare Function DllDXGetFileInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal deviceType As String, ByVal fileMessage As String, ByRef crcStatus As Integer, ByRef blockNum As Integer) As Integer
    Friend Declare Function DllDXGetSampleDataInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trigmsec As Integer, ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, ByRef alarmNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    Friend Declare Function DllDXGetChannelNumInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef extChNum As Integer) As Integer
    Friend Declare Function DllDXGetChannelInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal chname As String, ByVal tag As String, ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    Friend Declare Function DllDXGetShortData Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Short, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllDXGetLongData Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Integer, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllDXGetAlarmData Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal num As Integer, ByRef data As Byte) As Integer
    ''' <summary>
    ''' A DX file keeps each alarm with the sample and time where it went on and where it went off.
    ''' </summary>
    Friend Declare Function DllDXGetAlarmInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef chIndex As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef startDataNo As Integer, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endDataNo As Integer, ByRef endTime As Integer, ByRef endmsec As Integer) As Integer
    Friend Declare Function DllDXGetMessageNum Lib "DllDXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllDXGetMessage Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, ByVal msgStr As String, ByRef action As Integer, ByRef writeGroup As DXADVInt64, ByRef msgTime As Integer, ByRef msgmsec As Integer, ByRef actTime As Integer, ByRef actmsec As Integer) As Integer
    Friend Declare Function DllDXGetBatchInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
    Friend Declare Function DllDXGetBatchNames Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
    Friend Declare Function DllDXGetBatchComment Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef cmtTime As Integer, ByRef cmtmsec As Integer, ByVal userName As String, ByVal comment As String) As Integer
    ''' <summary>
    ''' The batch texts 0, 1 and 2 are the application, the supervisor and the manager.
    ''' </summary>
    Friend Declare Function DllDXGetBatchDescription Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal title As String, ByVal text As String) As Integer
    Friend Declare Function DllDXGetGroupNum Lib "DllDXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllDXGetGroupInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal groupName As String, ByRef chNum As Integer) As Integer
    Friend Declare Function DllDXGetGroupChannel Lib "DllDXFileAccess" (ByVal Handle As Integer, ByVal groupIndex As Integer, ByVal chIdxInGrp As Integer, ByRef chIndex As Integer) As Integer
    Friend Declare Function DllDXGetUserNum Lib "DllDXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer

#End Region

#Region "Variables"

    ''' <summary>
    ''' Buffers and values shared by the routines of this module, as in the DXADV reader: each call
    ''' overwrites what the previous one left.
    ''' </summary>
    Private serialNo, deviceType, comment, startUser, stopUser, userName, msgStr, batchName, title, text, chname, tag, Unit, groupName As VB6.FixedLengthString
    Private GUID() As Byte
    Private startDataNo, endDataNo, writeGroup As DXADVInt64
    Private startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, FileNo As Integer
    Private trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum As Integer

    ''' <summary>
    ''' The characters the readers keep of a text the library returns.
    ''' </summary>
    Private Const sTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

#End Region

    ''' <summary>
    ''' The module creates its buffers before any of its members is used.
    ''' </summary>
    Sub New()
        sub_DXClearValues()
    End Sub

    ''' <summary>
    ''' Creates the shared text buffers, empty, with the sizes the library writes into them (as in
    ''' the DXADV reader): serial number, device type, user and group names 20, comment, message and
    ''' batch text 50, batch name, text title and tag 32, channel name 16, unit 8; and the 16-byte
    ''' GUID buffer.
    ''' </summary>
    Friend Sub sub_DXClearValues()
        serialNo = New VB6.FixedLengthString(20)
        deviceType = New VB6.FixedLengthString(20)
        startUser = New VB6.FixedLengthString(20)
        stopUser = New VB6.FixedLengthString(20)
        userName = New VB6.FixedLengthString(20)
        groupName = New VB6.FixedLengthString(20)
        comment = New VB6.FixedLengthString(50)
        msgStr = New VB6.FixedLengthString(50)
        text = New VB6.FixedLengthString(50)
        batchName = New VB6.FixedLengthString(32)
        title = New VB6.FixedLengthString(32)
        tag = New VB6.FixedLengthString(32)
        chname = New VB6.FixedLengthString(16)
        Unit = New VB6.FixedLengthString(8)
        GUID = New Byte(15) {}
    End Sub

    ''' <summary>
    ''' Reads the header as DXADVGetInfo does, and the batch: sFileType tells display data (file
    ''' type ending in hex 2) from event data (ending in 1); start, end and trigger come as date and
    ''' time with milliseconds; sSampleRate is the interval in ms, sTimeCorrect the number of time
    ''' changes, the conditions are the start and end factors; started/stopped by are the batch's
    ''' start and stop actions with their users; lUserInfo is the number of login users; sGroupName
    ''' joins the group names with " - " and lChInGrpNum is the largest group; every alarm of a DX
    ''' file is one that went on, so lAlarmON is the number of alarms. Of a valid batch (lBatchFlag
    ''' not 0) come its name, lot number, the three batch texts (application, supervisor, manager),
    ''' the three comments and the user and time ("date time") of the first comment; without a
    ''' batch these outputs keep the caller's values. Errors are logged; outputs set before keep
    ''' their values.
    ''' </summary>
    Friend Sub DXGetInfo(ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef lBatchFlag As Integer, ByRef sBatchApplication As String, ByRef sBatchSupervisor As String, ByRef sBatchManager As String, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchCommentUser As String, ByRef sBatchCommentTime As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lTotal, lStartAction, lStopAction, lLotDigits, lCmtTime, lCmtMsec As Integer
        Dim sDate As String = "", sTimeMsec As String = ""
        Dim arText(2) As String, arComment(2) As String
        Dim arGroupName() As String = Nothing, arGroupChannelCount() As Integer = Nothing
        ' Action codes 1 to 5 have names; any other code keeps its number, so 7 becomes "[UNKNOWN-7]".
        Dim fAction = Function(lAction As Integer) If(lAction >= 1 AndAlso lAction <= 5, {"[KEY]", "[REMOTE]", "[COMMUNICATION]", "[EVENT]", "[SYSTEM IN]"}(lAction - 1), "[UNKNOWN-" & lAction & "]")
        Try
            DllDXopenReadFile(sFileName, lhandler)
            DllDXGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            sSerialNo = fkt_StrFilter(serialNo.Value, sTextChars, True)
            sFileType = fkt_FileTypeName(fileType)
            deviceType.Value = ""
            comment.Value = ""
            DllDXGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lBlockNum)
            sDeviceType = fkt_StrFilter(deviceType.Value, sTextChars, True)
            sFileMessage = fkt_StrFilter(comment.Value, sTextChars, True)
            DllDXGetChannelNumInfo(lhandler, lTotal, lMeasChannelCount, lMathChannelCount, lExtChannelCount)
            DllDXGetSampleDataInfo(lhandler, lTriggerNo, trigTime, trig_msec, interval, lValidDataCount, channelNum, lAlarmNum, lAlarmLevels)
            sSampleRate = interval.ToString
            sTimeCorrect = timeChangeCnt.ToString
            sStartingCond = startFactor.ToString
            sDividingCond = endFactor.ToString
            ConvertRecorderTimeInSecToDateTime(startTime, startmsec, Nothing, 0, timeChangeCnt, sDate, sTimeMsec, sStartTimeEasy)
            sStartTime = sDate & " " & sTimeMsec
            ConvertRecorderTimeInSecToDateTime(endTime, endmsec, Nothing, 0, timeChangeCnt, sDate, sTimeMsec, sEndTimeEasy)
            sEndTime = sDate & " " & sTimeMsec
            ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, Nothing, 0, timeChangeCnt, sTriggerDate, sTriggerTime)
            sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            DllDXGetUserNum(lhandler, lUserInfo)
            startUser.Value = ""
            stopUser.Value = ""
            DllDXGetBatchInfo(lhandler, lStartAction, lStopAction, startUser.Value, stopUser.Value, lBatchFlag)
            sStartUser = fkt_StrFilter(startUser.Value, sTextChars, True)
            sStopUser = fkt_StrFilter(stopUser.Value, sTextChars, True)
            sStartedBy = fAction(lStartAction)
            sStoppedBy = fAction(lStopAction)
            If lBatchFlag <> 0 Then
                batchName.Value = ""
                DllDXGetBatchNames(lhandler, batchName.Value, lBatchNo, lLotDigits)
                sBatchName = fkt_StrFilter(batchName.Value, sTextChars, True)
                For k As Integer = 0 To 2
                    title.Value = ""
                    text.Value = ""
                    DllDXGetBatchDescription(lhandler, k, title.Value, text.Value)
                    arText(k) = fkt_StrFilter(text.Value, sTextChars, True)
                    userName.Value = ""
                    comment.Value = ""
                    DllDXGetBatchComment(lhandler, k, lCmtTime, lCmtMsec, userName.Value, comment.Value)
                    arComment(k) = fkt_StrFilter(comment.Value, sTextChars, True)
                    If k = 0 Then
                        sBatchCommentUser = fkt_StrFilter(userName.Value, sTextChars, True)
                        ConvertRecorderTimeInSecToDateTime(lCmtTime, lCmtMsec, Nothing, 0, timeChangeCnt, "", "", "", sBatchCommentTime)
                    End If
                Next
                sBatchApplication = arText(0)
                sBatchSupervisor = arText(1)
                sBatchManager = arText(2)
                sBatchComment1 = arComment(0)
                sBatchComment2 = arComment(1)
                sBatchComment3 = arComment(2)
            End If
            DXGetGroupInfo(lhandler, sFileName, arGroupName, arGroupChannelCount, Nothing)
            If arGroupName IsNot Nothing Then
                lGroupNum = arGroupName.Length
                lChInGrpNum = arGroupChannelCount.Max
                sGroupName = String.Join(" - ", arGroupName)
            End If
            DllDXGetMessageNum(lhandler, lEventNum)
            lAlarmON = lAlarmNum
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        DllDXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the header through DXGetInfo, lists it in the list box, with "File damaged!" first when
    ''' the CRC check failed, and returns the name/value pairs. cls_data sends every file of an
    ''' unknown extension here too: a file the library cannot open, like any error, puts the debug
    ''' text into the list box and returns Nothing, as in fkt_ReadDXADVFileInfo.
    ''' </summary>
    Friend Function fkt_ReadDXFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        Dim sbDebug As New StringBuilder
        sbDebug.Append("DllDXFileAccess.fkt_ReadDXFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        Try
            Dim lhandler As Integer
            If DllDXopenReadFile(sFileName, lhandler) <> 0 Then Throw New IO.IOException("DllDXopenReadFile cannot read " & sFileName)
            DllDXcloseReadFile(lhandler)
            Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lBatchFlag, lBatchNo As Integer
            Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName, sStartTimeEasy, sEndTimeEasy As String
            Dim sBatchApplication, sBatchSupervisor, sBatchManager, sBatchName, sBatchCommentUser, sBatchCommentTime, sBatchComment1, sBatchComment2, sBatchComment3 As String
            DXGetInfo(sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels,
                      lBatchFlag, sBatchApplication, sBatchSupervisor, sBatchManager, sBatchName, lBatchNo, sBatchCommentUser, sBatchCommentTime, sBatchComment1, sBatchComment2, sBatchComment3, sStartTimeEasy, sEndTimeEasy)
            Dim arData(,) As String = {{"sFileType", sFileType}, {"sDeviceType", sDeviceType}, {"sSerialNo", sSerialNo}, {"sFileMessage", sFileMessage},
                                       {"lMeasChannelCount", lMeasChannelCount}, {"lMathChannelCount", lMathChannelCount}, {"lExtChannelCount", lExtChannelCount},
                                       {"sSampleRate", sSampleRate}, {"lValidDataCount", lValidDataCount}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime},
                                       {"sStartTimeEasy", sStartTimeEasy}, {"sEndTimeEasy", sEndTimeEasy}, {"sTriggerDateTime", sTriggerDateTime},
                                       {"sTimeCorrect", sTimeCorrect}, {"sStartedBy", sStartedBy & " " & sStartUser}, {"sStoppedBy", sStoppedBy & " " & sStopUser},
                                       {"sGroupName", sGroupName}, {"lAlarmNum", lAlarmNum}, {"lEventNum", lEventNum}, {"sBatchName", sBatchName}, {"lBatchNo", lBatchNo}}
            Dim arLabel() As String = {"File Type", "Device Type", "Serial No", "File Message", "Meas. Ch. Count", "Math Ch. Count", "Ext. Ch. Count",
                                       "Sampling Int.", "Data Count", "Start Time", "End Time", "", "", "Trigger", "Time Correct.", "Started by", "Stopped by",
                                       "Group Name", "Alarm Num.", "Event Num.", "Batch Name", "Lot No."}
            Return fkt_ShowFileInfo(obj_lstview, lCRCStatus, arLabel, arData)
        Catch ex As Exception
            Return fkt_ShowFileInfoError(obj_lstview, sbDebug, ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills the report tags as DXADVGetFileElements does: ti_F the file message, ti_R the device
    ''' type, ti_S the serial number, ti_C the file number, the date and time tags from the start
    ''' time, ti_1 to ti_36 the group names and, of a valid batch, ti_B its name, ti_L to ti_LLLL its
    ''' lot number and ti_C1 to ti_C3 its three comments. Returns the two-column array of tag name
    ''' and value; after an error only the ti_O and ti_B pairs.
    ''' </summary>
    Friend Function DXGetFileElements(ByVal sFileName As String) As Array
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetFileElements").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lBatchFlag, lLotNo, l As Integer
        Dim s As String = "", sBatchName As String = "", sComment1 As String = "", sComment2 As String = "", sComment3 As String = ""
        Dim dtStart As Date
        Dim arGroupName() As String = Nothing
        Try
            sub_clearFormatTags()
            DXGetInfo(sFileName, l, s, ti_R, ti_S, ti_F, l, l, l, l, s, s, s, s, s, s, s, l, l, s, s, s, s, s, s, l, l, s, l, l, l, l, l,
                      lBatchFlag, s, s, s, sBatchName, lLotNo, s, s, sComment1, sComment2, sComment3)
            DllDXopenReadFile(sFileName, lhandler)
            DllDXGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            ti_C = FileNo.ToString
            ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dtStart, 0, timeChangeCnt)
            ti_DD = dtStart.Day.ToString("00")
            ti_MM = dtStart.Month.ToString("00")
            ti_YY = Right(dtStart.Year.ToString, 2)
            ti_YYYY = dtStart.Year.ToString
            ti_HH = dtStart.Hour.ToString("00")
            ti__mm = dtStart.Minute.ToString("00")
            ti_SS = dtStart.Second.ToString("00")
            DXGetGroupInfo(lhandler, sFileName, arGroupName, Nothing, Nothing)
            DllDXcloseReadFile(lhandler)
            sub_SetGroupTags(arGroupName)
            If lBatchFlag <> 0 Then
                ti_B = sBatchName
                ti_L = lLotNo.ToString
                ti_C1 = sComment1
                ti_C2 = sComment2
                ti_C3 = sComment3
            End If
            ti_LL = lLotNo.ToString("00")
            ti_LLL = lLotNo.ToString("000")
            ti_LLLL = lLotNo.ToString("0000")
            Return fkt_FormatTags()
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            DllDXcloseReadFile(lhandler)
            Return {{"ti_O", ""}, {"ti_B", ti_B}}
        End Try
    End Function

    ''' <summary>
    ''' One channel of DXGetChDataInfoEx (chIndex from 0), as the list gives it. An index outside the
    ''' file's channels leaves the outputs as they were.
    ''' </summary>
    Friend Sub DXGetChDataInfo(ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)
        Dim lstChannels As List(Of cls_ListChannelInfo) = DXGetChDataInfoEx(0, sFileName)
        If chIndex < 0 OrElse chIndex >= lstChannels.Count Then Exit Sub
        With lstChannels(chIndex)
            iChannelNo = CShort(.iChannelNo)
            sChannelName = .sChannelName
            sChannelTag = .sChannelTag
            sChannelUnit = .sChannelUnit
            lChannelType = .iChannelType
            lChannelDecPoint = .iChannelDecPoint
            lChannelColor = .iChannelColor
            dChannelMinVal = .dChannelMin
            dChannelMaxVal = .dChannelMax
            lChannelyAxis = .iChannelyAxis
            lChannellinScl = .iChannellinScl
            lChannellogMin = .iChannellogMin
            lChannellogMax = .iChannellogMax
        End With
    End Sub

    ''' <summary>
    ''' One entry per channel, indexes 0 to measured plus math plus external minus one, as in
    ''' DXADVGetChDataInfoEx: the channel number is Val of the digits of the name, a blank tag falls
    ''' back to the name and the tag comment to the tag. Errors are logged; the list holds the
    ''' channels read so far.
    ''' </summary>
    Friend Function DXGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetChDataInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstChannels As New List(Of cls_ListChannelInfo)
        Dim lhandler As Integer = lhandle
        Dim lTotal, lMeas, lMath, lExt As Integer
        Try
            If lhandle = 0 Then DllDXopenReadFile(sFileName, lhandler)
            DllDXGetChannelNumInfo(lhandler, lTotal, lMeas, lMath, lExt)
            For k As Integer = 0 To lMeas + lMath + lExt - 1
                Dim clsChannel As New cls_ListChannelInfo
                tag.Value = ""
                Unit.Value = ""
                With clsChannel
                    DllDXGetChannelInfo(lhandler, k, .iChannelType, .iChannelDataType, chname.Value, tag.Value, Unit.Value, .iChannelDecPoint, .dChannelMin, .dChannelMax, .iChannelColor, .iChannelyAxis, .iChannellinScl, .iChannellogMin, .iChannellogMax)
                    .sChannelName = fkt_StrFilter(chname.Value, sTextChars, True)
                    .iChannelNo = CInt(Val(fkt_StrFilter(.sChannelName, "0123456789", True)))
                    .sChannelTag = fkt_StrFilter(tag.Value, sTextChars, True)
                    If .sChannelTag.Trim.Length = 0 Then .sChannelTag = .sChannelName
                    .sChannelTagComment = .sChannelTag
                    .sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)
                End With
                lstChannels.Add(clsChannel)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXcloseReadFile(lhandler)
        Return lstChannels
    End Function

    ''' <summary>
    ''' Fills the arrays of DXADVGetMeasData for channel positions 1 to UBound(sChIndex) - 1, which
    ''' read the file's channels 0, 1, ...: row 0 of dDatamin and dDatamax gets the number in
    ''' sChIndex, rows 1 to iValidNum the samples divided by 10 ^ iDecPoint; of log scales 4 and 5
    ''' the file keeps the exponent times 1000 (2000 gives 100), kind 3 stays linear here (the
    ''' caller scales it with fkt_logvalue). Event files read only the minimum values. As for
    ''' DXADVGetMeasData the caller hands the start in sTime(0) (milliseconds of the day), its date
    ''' in sTimeEasy(0) and the interval in sTimeMsec(0) (its decimal separator dropped, so "1.500"
    ''' is 1500 ms); entries 0 to iValidNum - 1 of the time arrays step from there through
    ''' fkt_MsecToTime. Errors are logged.
    ''' </summary>
    Friend Sub DXGetMeasData(ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetMeasData").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer
        Dim iData(iValidNum) As Short, lData(iValidNum) As Integer
        Try
            Dim lTimeInMsec As Integer = CInt(sTime(0)), sStartDate As String = sTimeEasy(0)
            Dim lStepMsec As Integer = CInt(sTimeMsec(0).Replace(gl_sDecSeparator, ""))
            For k As Integer = 0 To iValidNum - 1
                fkt_MsecToTime(lTimeInMsec, sStartDate, sDate(k), sTime(k), sTimeEasy(k), sTimeMsec(k))
                lTimeInMsec += lStepMsec
            Next
            DllDXopenReadFile(sFileName, lhandler)
            Dim lstChannels As List(Of cls_ListChannelInfo) = DXGetChDataInfoEx(lhandler, sFileName)
            For iCh As Integer = 1 To UBound(sChIndex) - 1
                Dim clsChannel As cls_ListChannelInfo = lstChannels(iCh - 1)
                dDatamin(0, iCh) = Val(sChIndex(iCh))
                dDatamax(0, iCh) = Val(sChIndex(iCh))
                For lMinMax As Integer = 0 To If(bEventFile, 0, 1)
                    If clsChannel.iChannelDataType = 0 Then
                        DllDXGetShortData(lhandler, iCh - 1, 0, lMinMax, iValidNum, iData(0), startTime, startmsec)
                    Else
                        DllDXGetLongData(lhandler, iCh - 1, 0, lMinMax, iValidNum, lData(0), startTime, startmsec)
                    End If
                    For k As Integer = 0 To iValidNum - 1
                        Dim lRaw As Integer = If(clsChannel.iChannelDataType = 0, iData(k), lData(k))
                        Dim dValue As Double = If(clsChannel.iChannellinScl = 4 OrElse clsChannel.iChannellinScl = 5, 10 ^ (lRaw / 1000), lRaw) / 10 ^ iDecPoint(iCh)
                        If lMinMax = 0 Then dDatamin(k + 1, iCh) = dValue Else dDatamax(k + 1, iCh) = dValue
                    Next
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        DllDXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' One entry per selected channel and sample, by channel and then by sample, as
    ''' DXADVGetMeasDataEx gives them. Channels are chosen by number: all without lists, else those
    ''' in sIncludeChannel, else all but those in sExcludeChannel (the exclude list wins when both
    ''' are given). Values are raw / 10 ^ decimals; log kinds 4 and 5 keep the exponent times 1000,
    ''' kind 3 spreads the raw value over the decades (fkt_logvalue). Event data (file type ending
    ''' in hex 1) have one value per sample, so ValueMax is ValueMin. sDate, sTime (with
    ''' milliseconds), sTimeEasy and sTimeMsec are resized to the samples and filled. bDemoVersion
    ''' (default True) blanks samples 0, 5, 10, ...: values and alarm 0, date and time "DEMO" (in the
    ''' returned arrays too). Errors are logged and the entries read so far come back.
    ''' </summary>
    Friend Function DXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetMeasDataEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstValues As New List(Of cls_ListMeasurementValues)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lTime, lMsec As Integer
        Try
            If lhandle = 0 Then DllDXopenReadFile(sFileName, lhandler)
            DllDXGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            Dim bEventData As Boolean = Right(Hex(fileType), 1) = "1"
            DllDXGetSampleDataInfo(lhandler, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
            Dim lstChannels As List(Of cls_ListChannelInfo) = DXGetChDataInfoEx(lhandler, sFileName)
            Dim lstSelected As New List(Of Integer)
            For iIndex As Integer = 0 To lstChannels.Count - 1
                Dim sNo As String = lstChannels(iIndex).iChannelNo.ToString
                If Not IsNothing(sExcludeChannel) Then
                    If clsConvert.ConvArray2ListObject(sExcludeChannel).Contains(sNo) Then Continue For
                ElseIf Not IsNothing(sIncludeChannel) Then
                    If Not clsConvert.ConvArray2ListObject(sIncludeChannel).Contains(sNo) Then Continue For
                End If
                lstSelected.Add(iIndex)
            Next
            ReDim sDate(dataNum - 1), sTime(dataNum - 1), sTimeEasy(dataNum - 1), sTimeMsec(dataNum - 1)
            Dim sDateTime(dataNum - 1) As String, lTimeInSec(dataNum - 1) As Integer, lTimeInMsec(dataNum - 1) As Integer
            Dim iData(dataNum) As Short, lData(dataNum) As Integer, bAlarm(dataNum) As Byte
            ' The times are read once, through the first selected channel, and shared by all.
            For i As Integer = 0 To dataNum - 1
                DllDXGetShortData(lhandler, If(lstSelected.Count > 0, lstSelected(0), 0), i, 0, 1, iData(0), lTime, lMsec)
                ConvertRecorderTimeInSecToDateTime(lTime, lMsec, Nothing, 0, timeChangeCnt, sDate(i), sTime(i), sTimeEasy(i), sDateTime(i), sTimeMsec(i), lTimeInSec(i))
                lTimeInMsec(i) = lMsec
            Next
            For Each iIndex As Integer In lstSelected
                Dim clsChannel As cls_ListChannelInfo = lstChannels(iIndex)
                Dim dValues(1)() As Double
                For lMinMax As Integer = 0 To If(bEventData, 0, 1)
                    If clsChannel.iChannelDataType = 0 Then
                        DllDXGetShortData(lhandler, iIndex, 0, lMinMax, dataNum, iData(0), lTime, lMsec)
                    Else
                        DllDXGetLongData(lhandler, iIndex, 0, lMinMax, dataNum, lData(0), lTime, lMsec)
                    End If
                    dValues(lMinMax) = New Double(dataNum) {}
                    For i As Integer = 0 To dataNum - 1
                        Dim lRaw As Integer = If(clsChannel.iChannelDataType = 0, iData(i), lData(i))
                        Dim dFactor As Double = 10 ^ clsChannel.iChannelDecPoint
                        Select Case clsChannel.iChannellinScl
                            Case 4, 5
                                dValues(lMinMax)(i) = 10 ^ (lRaw / 1000) / dFactor
                            Case 3
                                dValues(lMinMax)(i) = fkt_logvalue(lRaw / dFactor, clsChannel.iChannellogMax, clsChannel.iChannellogMin, clsChannel.dChannelMin / dFactor, clsChannel.dChannelMax / dFactor)
                            Case Else
                                dValues(lMinMax)(i) = lRaw / dFactor
                        End Select
                    Next
                Next
                If bEventData Then dValues(1) = dValues(0)
                DllDXGetAlarmData(lhandler, iIndex, 0, dataNum, bAlarm(0))
                For i As Integer = 0 To dataNum - 1
                    If bDemoVersion AndAlso i Mod 5 = 0 Then
                        dValues(0)(i) = 0
                        dValues(1)(i) = 0
                        bAlarm(i) = 0
                        sDate(i) = "DEMO"
                        sDateTime(i) = "DEMO"
                        sTime(i) = "DEMO"
                        sTimeEasy(i) = "DEMO"
                    End If
                    Dim clsValue As New cls_ListMeasurementValues With {.MeasurementIndex = i, .Channel = clsChannel.iChannelNo, .ChannelIndex = iIndex, .AlarmStatus = bAlarm(i),
                        .DecPoint = clsChannel.iChannelDecPoint, .ValueMin = dValues(0)(i), .ValueMax = dValues(1)(i), .lTimeInSec = lTimeInSec(i), .lTimeInMSec = lTimeInMsec(i),
                        .sDate = sDate(i), .sDateTime = sDateTime(i), .sTime = sTime(i), .sTimeEasy = sTimeEasy(i), .sTimeMsec = sTimeMsec(i), .sChannelName = clsChannel.sChannelName,
                        .sChannelTAG = clsChannel.sChannelTag, .sChannelTAGComment = clsChannel.sChannelTagComment, .sChannelUnit = clsChannel.sChannelUnit}
                    If sDateTime(i) <> "DEMO" Then clsValue.dtDateTime = Date.Parse(sDateTime(i))
                    lstValues.Add(clsValue)
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXcloseReadFile(lhandler)
        Return lstValues
    End Function

    ''' <summary>
    ''' The single message EventNo (from 0) of DXGetEventInfoEx: sEventTime is the time without
    ''' milliseconds, sEventDataType the entry kind. A number outside the file's messages leaves the
    ''' outputs as they were.
    ''' </summary>
    Friend Sub DXGetEventInfo(ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)
        Dim lstEvents As List(Of cls_ListEvents) = DXGetEventInfoEx(0, sFileName, False)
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
    ''' One entry per message, in index order, as DXADVGetEventInfoEx gives them: the message number
    ''' from 1, the sample, text and user, the entry kind of the action (0 and 1 key, 2 remote, 3
    ''' communication, 4 event entry, else "unknown"), the time and the time it was written
    ''' (act time), seconds and seconds and milliseconds as one number, group "ALL". As in
    ''' DXADVGetEventInfoEx, bDemoVersion masks nothing. Errors are logged and the messages read so
    ''' far come back.
    ''' </summary>
    Friend Function DXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetEventInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstEvents As New List(Of cls_ListEvents)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lMessageNum, lDataIdx, lMsgNo, lAction, lMsgTime, lMsgMsec, lActTime, lActMsec As Integer
        Try
            If lhandle = 0 Then DllDXopenReadFile(sFileName, lhandler)
            DllDXGetMessageNum(lhandler, lMessageNum)
            For x As Integer = 0 To lMessageNum - 1
                userName.Value = ""
                msgStr.Value = ""
                DllDXGetMessage(lhandler, x, lDataIdx, userName.Value, lMsgNo, msgStr.Value, lAction, writeGroup, lMsgTime, lMsgMsec, lActTime, lActMsec)
                Dim clsEvent As New cls_ListEvents With {.EventNo = x, .lEventScanNo = lDataIdx, .lEventMessageNo = lMsgNo + 1, .lEventUserInfo = lAction,
                    .sEventStr = Trim(fkt_StrFilter(msgStr.Value, sTextChars, True)), .sEventUser = Trim(fkt_StrFilter(userName.Value, sTextChars, True)),
                    .lTimeInSec = lMsgTime, .lTimeInMSec = CLng(lMsgTime.ToString & lMsgMsec.ToString("000")), .lEventGroupID = 0, .sEventGroupName = "ALL"}
                Select Case lAction
                    Case 0, 1
                        clsEvent.sEventActDataType = "Key entry"
                    Case 2
                        clsEvent.sEventActDataType = "Remote entry"
                    Case 3
                        clsEvent.sEventActDataType = "Communication entry"
                    Case 4
                        clsEvent.sEventActDataType = "Event entry"
                    Case Else
                        clsEvent.sEventActDataType = "unknown"
                End Select
                ConvertRecorderTimeInSecToDateTime(lMsgTime, lMsgMsec, Nothing, 0, 0, clsEvent.sEventDate, clsEvent.sEventTimeWithMsec, clsEvent.sEventTime)
                ConvertRecorderTimeInSecToDateTime(lActTime, lActMsec, Nothing, 0, 0, clsEvent.sEventActDate, clsEvent.sEventActTime)
                lstEvents.Add(clsEvent)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXcloseReadFile(lhandler)
        Return lstEvents
    End Function

    ''' <summary>
    ''' The single alarm alarmNo (from 0) of DXGetAlarmInfoEx; the start and end times are the times
    ''' with milliseconds. A number outside the file's alarms leaves the outputs as they were.
    ''' </summary>
    Friend Sub DXGetAlarmInfo(ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef sAlarmType As String, ByRef lAlarmLevel As Integer)
        Dim lstAlarms As List(Of cls_ListAlarmValues) = DXGetAlarmInfoEx(0, sFileName, False)
        If alarmNo < 0 OrElse alarmNo >= lstAlarms.Count Then Exit Sub
        With lstAlarms(alarmNo)
            lAlarmChannelNo = .lAlarmChannelNo
            lAlarmStartNo = .lAlarmStartNo
            sAlarmStartDate = .sAlarmStartDate
            sAlarmStartTime = .sAlarmStartTimeWithMsec
            lAlarmEndNo = .lAlarmEndNo
            sAlarmEndDate = .sAlarmEndDate
            sAlarmEndTime = .sAlarmEndTimeWithMsec
            sAlarmType = .sAlarmType
            lAlarmLevel = .lAlarmLevel
        End With
    End Sub

    ''' <summary>
    ''' One entry per alarm of the file: channel name and number (digits of the name), level, the
    ''' alarm type with its short form (as in DXADVGetAlarmInfoEx: 0 OFF, 1 H, 2 L, 3 dH, 4 dL, 5 rH,
    ''' 6 rL, 7 tH, 8 tL, any other code blank), and where it went on and off: sample number, date,
    ''' time, time with milliseconds and recorder seconds. bDemoVersion (default True) masks every
    ''' fifth alarm from the first: its channel name, dates, times and types read "DEMO". Errors are
    ''' logged and the alarms read so far come back.
    ''' </summary>
    Friend Function DXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetAlarmInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstAlarms As New List(Of cls_ListAlarmValues)
        Dim lhandler As Integer = CInt(lhandle)
        Dim arType() As String = {"OFF", "Absolute value High", "Absolute value Low", "Difference High", "Difference Low", "Rate of change High", "Rate of change Low", "Delay High", "Delay Low"}
        Dim arTypeShort() As String = {"O", "H", "L", "dH", "dL", "rH", "rL", "tH", "tL"}
        Dim lChIndex, lLevel, lType, lStartNo, lStartTime, lStartMsec, lEndNo, lEndTime, lEndMsec As Integer
        Try
            If lhandle = 0 Then DllDXopenReadFile(sFileName, lhandler)
            DllDXGetSampleDataInfo(lhandler, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
            Dim lstChannels As List(Of cls_ListChannelInfo) = DXGetChDataInfoEx(lhandler, sFileName)
            For x As Integer = 0 To alarmEventNum - 1
                DllDXGetAlarmInfo(lhandler, x, lChIndex, lLevel, lType, lStartNo, lStartTime, lStartMsec, lEndNo, lEndTime, lEndMsec)
                Dim clsAlarm As New cls_ListAlarmValues With {.sAlarmChannelName = lstChannels(lChIndex).sChannelName, .lAlarmChannelNo = lstChannels(lChIndex).iChannelNo,
                    .lAlarmLevel = lLevel, .lAlarmStartNo = lStartNo, .lAlarmEndNo = lEndNo, .sAlarmType = "", .sAlarmTypeShort = ""}
                If lType >= 0 AndAlso lType < arType.Length Then
                    clsAlarm.sAlarmType = arType(lType)
                    clsAlarm.sAlarmTypeShort = arTypeShort(lType)
                End If
                ConvertRecorderTimeInSecToDateTime(lStartTime, lStartMsec, Nothing, 0, 0, clsAlarm.sAlarmStartDate, clsAlarm.sAlarmStartTimeWithMsec, clsAlarm.sAlarmStartTime, "", "", clsAlarm.lAlarmStartTimeInSec)
                ConvertRecorderTimeInSecToDateTime(lEndTime, lEndMsec, Nothing, 0, 0, clsAlarm.sAlarmEndDate, clsAlarm.sAlarmEndTimeWithMsec, clsAlarm.sAlarmEndTime, "", "", clsAlarm.lAlarmEndTimeInSec)
                If bDemoVersion AndAlso x Mod 5 = 0 Then
                    With clsAlarm
                        .sAlarmChannelName = "DEMO" : .sAlarmStartDate = "DEMO" : .sAlarmStartTime = "DEMO" : .sAlarmEndDate = "DEMO" : .sAlarmEndTime = "DEMO"
                        .sAlarmType = "DEMO" : .sAlarmTypeShort = "DEMO"
                    End With
                End If
                lstAlarms.Add(clsAlarm)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXcloseReadFile(lhandler)
        Return lstAlarms
    End Function

    ''' <summary>
    ''' Fills one entry per display group, as DXADVGetGroupInfo does: its name, its channel count
    ''' and its channel numbers each followed by a comma, e.g. "1,2,". Errors are logged; the arrays
    ''' keep the groups read so far.
    ''' </summary>
    Friend Sub DXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXFileAccess.DXGetGroupInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim lGroupNum, lChNum, lChIndex As Integer
        Try
            If lhandle = 0 Then DllDXopenReadFile(sFileName, lhandler)
            Dim lstChannels As List(Of cls_ListChannelInfo) = DXGetChDataInfoEx(lhandler, sFileName)
            DllDXGetGroupNum(lhandler, lGroupNum)
            For j As Integer = 0 To lGroupNum - 1
                ReDim Preserve arGroupName(j)
                ReDim Preserve arGroupChannelCount(j)
                ReDim Preserve arGroupChannel(j)
                groupName.Value = ""
                DllDXGetGroupInfo(lhandler, j, groupName.Value, lChNum)
                arGroupName(j) = fkt_StrFilter(groupName.Value, sTextChars, True)
                arGroupChannelCount(j) = lChNum
                arGroupChannel(j) = ""
                For k As Integer = 0 To lChNum - 1
                    DllDXGetGroupChannel(lhandler, j, k, lChIndex)
                    arGroupChannel(j) &= lstChannels(lChIndex).iChannelNo & ","
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXcloseReadFile(lhandler)
    End Sub

End Module
