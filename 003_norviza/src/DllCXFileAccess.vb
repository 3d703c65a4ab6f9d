Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

''' <summary>
''' The reader of CX recorder files (CEV event data, CDS display data) through the CX file-access
''' library. A CX file holds what a DX Advanced file holds, so the readers follow those of
''' DllDXADVFileAccess, plus the control channels of the loops, alarms with end and acknowledge,
''' control-mode records and PV and time events. With lhandle 0 a reader opens the file by name and
''' closes it again; any other value is the caller's open handle and is left open. Errors are
''' logged, not rethrown; outputs set before an error keep their values.
''' </summary>
Module DllCXFileAccess

#Region "DLL Functions"

    ''' <summary>
    ''' In the shape of the DXADV library's entry points where the data are alike: text outputs are
    ''' ByVal Strings (callers pass FixedLengthString.Value), data outputs take the first element of
    ''' the caller's array. GetChannelNumInfo adds the control channels; GetAlarmEventData gives an
    ''' alarm with its end and acknowledge (row number -1 when there is none).
    ''' </summary>
    Friend Declare Function DllCXopenReadFile Lib "DllCXFileAccess" (ByVal FileName As String, ByRef handle As Integer) As Integer
    Friend Declare Sub DllCXcloseReadFile Lib "DllCXFileAccess" (ByRef handle As Integer)
    Friend Declare Function DllCXGetCnctInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, ByRef startDataNo As DXADVInt64, ByRef endDataNo As DXADVInt64, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef fileType As Integer, ByRef timeChangeCnt As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer, ByRef guid As Byte, ByRef fileNo As Integer) As Integer
    Friend Declare Function DllCXGetFileInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal deviceType As String, ByVal fileMessage As String, ByRef crcStatus As Integer, ByRef blockNum As Integer) As Integer
    Friend Declare Function DllCXGetSampleDataInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trigmsec As Integer, ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, ByRef alarmNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    Friend Declare Function DllCXGetChannelNumInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef extChNum As Integer, ByRef ctrlChNum As Integer) As Integer
    Friend Declare Function DllCXGetChannelInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal chname As String, ByVal tag As String, ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    Friend Declare Function DllCXGetShortData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Short, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllCXGetLongData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Integer, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
    Friend Declare Function DllCXGetAlarmData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal num As Integer, ByRef data As Byte) As Integer
    Friend Declare Function DllCXGetAlarmEventData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef chIndex As Integer, ByRef scanDataNo As Integer, ByRef alarmTime As Integer, ByRef alarmmsec As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef action As Integer, ByRef endDataNo As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef ackDataNo As Integer, ByRef ackTime As Integer, ByRef ackmsec As Integer, ByRef ackAction As Integer, ByRef ackUserFlag As Integer) As Integer
    Friend Declare Function DllCXGetMessageNum Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllCXGetMessage Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, ByVal msgStr As String, ByRef action As Integer, ByRef writeGroup As DXADVInt64, ByRef msgTime As Integer, ByRef msgmsec As Integer, ByRef actTime As Integer, ByRef actmsec As Integer) As Integer
    Friend Declare Function DllCXGetBatchInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
    Friend Declare Function DllCXGetBatchNames Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
    Friend Declare Function DllCXGetBatchCommentNum Lib "DllCXFileAccess" (ByVal Handle As Integer) As Integer
    Friend Declare Function DllCXGetBatchComment Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef cmtTime As Integer, ByRef cmtmsec As Integer, ByVal userName As String, ByVal comment As String) As Integer
    Friend Declare Function DllCXGetBatchDescriptionNum Lib "DllCXFileAccess" (ByVal Handle As Integer) As Integer
    Friend Declare Function DllCXGetBatchDescription Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal title As String, ByVal text As String) As Integer
    Friend Declare Function DllCXGetGroupNum Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllCXGetGroupInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal groupName As String, ByRef chNum As Integer) As Integer
    Friend Declare Function DllCXGetGroupChannel Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal groupIndex As Integer, ByVal chIdxInGrp As Integer, ByRef chIndex As Integer) As Integer
    Friend Declare Function DllCXGetUserNum Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer

    ''' <summary>
    ''' A control-mode record: its data number and time, the program states (run, hold, wait,
    ''' advance, program exists), the loop with its run, change-mode and status codes, the loop's tag
    ''' and the comment (buffers 32 and 50) and the remote flag. Flags are 0 (off) or 1 (on).
    ''' </summary>
    Friend Declare Function DllCXGetCtrlModeNum Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllCXGetCtrlModeInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataNo As Integer, ByRef modeTime As Integer, ByRef modemsec As Integer, ByRef progRun As Integer, ByRef hold As Integer, ByRef wait As Integer, ByRef adv As Integer, ByRef progExsit As Integer, ByRef loopNo As Integer, ByRef run As Integer, ByRef changeMode As Integer, ByRef status As Integer, ByVal tag As String, ByVal comment As String, ByRef remote As Integer) As Integer

    ''' <summary>
    ''' A PV or time event of a loop: on and off data numbers and times (off -1 while it is still
    ''' on), its type (coded as the alarm types), level, loop and kind (0 PV event, 1 time event).
    ''' </summary>
    Friend Declare Function DllCXGetTPVEventNum Lib "DllCXFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    Friend Declare Function DllCXGetTPVEventInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef onDataNo As Integer, ByRef onTime As Integer, ByRef onmsec As Integer, ByRef offDataNo As Integer, ByRef offTime As Integer, ByRef offmsec As Integer, ByRef eventType As Integer, ByRef level As Integer, ByRef loopNo As Integer, ByRef kind As Integer) As Integer

#End Region

#Region "Variables"

    ''' <summary>
    ''' Shared by every routine of this module, as in DllDXADVFileAccess: each library call
    ''' overwrites what the previous one left.
    ''' </summary>
    Dim serialNo, startUser, stopUser, userName, comment, msgStr, batchName, title, text, chname, tag, Unit As VB6.FixedLengthString
    Dim GUID() As Byte
    Dim startDataNo, endDataNo As DXADVInt64
    ''' <summary>
    ''' The times are converted with timeChangeCnt, so the connection info is read first.
    ''' </summary>
    Dim startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, FileNo As Int32
    Dim trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmNum, alarmLevelNum As Int32
    Dim totalNum, measChNum, mathChNum, extChNum, ctrlChNum As Int32
    Dim chType, dataType, decPnt, Color, yAxis, linScl, logMin, logMax As Int32
    Dim min, max As Double

    ''' <summary>
    ''' The characters the readers keep of a text the library returns.
    ''' </summary>
    Private Const sTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

#End Region

    ''' <summary>
    ''' The module creates its buffers before any of its members is used.
    ''' </summary>
    Sub New()
        sub_CXClearValues()
    End Sub

    ''' <summary>
    ''' Creates the shared text buffers, empty, with the sizes the library writes into them: serial
    ''' number and user names 20, comments, message and description text 50, batch name and
    ''' description title 32, channel name 16, tag 32, unit 8; and the 16-byte GUID buffer.
    ''' </summary>
    Friend Sub sub_CXClearValues()
        serialNo = New VB6.FixedLengthString(20)
        GUID = New Byte(15) {}
        startUser = New VB6.FixedLengthString(20)
        stopUser = New VB6.FixedLengthString(20)
        userName = New VB6.FixedLengthString(20)
        comment = New VB6.FixedLengthString(50)
        msgStr = New VB6.FixedLengthString(50)
        text = New VB6.FixedLengthString(50)
        batchName = New VB6.FixedLengthString(32)
        title = New VB6.FixedLengthString(32)
        chname = New VB6.FixedLengthString(16)
        tag = New VB6.FixedLengthString(32)
        Unit = New VB6.FixedLengthString(8)
    End Sub

    ''' <summary>
    ''' Reads the connection info of an open handle into the module's fields.
    ''' </summary>
    Private Sub sub_CXReadCnctInfo(ByVal lhandler As Integer)
        DllCXGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
    End Sub

    ''' <summary>
    ''' Reads the header into display strings and counts, as DXADVGetInfo does: sFileType tells
    ''' display data (file type ending in hex 2) from event data (ending in 1); start, end and
    ''' trigger are "date time.msec"; sSampleRate is the interval in ms, sTimeCorrect the number of
    ''' time changes; started/stopped by and the users come from the batch info, lUserInfo is the
    ''' number of login users; sGroupName joins the group names with " - " and lChInGrpNum is the
    ''' largest group. lCtrlChannelCount counts the control channels, lAlarmON the alarms still on at
    ''' the end of the file, lCtrlEventNum the control-mode records and lPVEventNum the PV and time
    ''' events.
    ''' </summary>
    Friend Sub CXGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lCtrlChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef lCtrlEventNum As Integer, ByRef lPVEventNum As Integer, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim deviceType As New VB6.FixedLengthString(20)
        Dim s As String = "", sDate As String = "", sTimeMsec As String = ""
        Dim arGroupName() As String = Nothing, arGroupChannelCount() As Integer = Nothing
        Try
            If lHandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            sSerialNo = fkt_StrFilter(serialNo.Value, sTextChars, True)
            sFileType = fkt_FileTypeName(fileType)
            comment.Value = ""
            DllCXGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lBlockNum)
            sDeviceType = fkt_StrFilter(deviceType.Value, sTextChars, True)
            sFileMessage = fkt_StrFilter(comment.Value, sTextChars, True)
            DllCXGetChannelNumInfo(lhandler, totalNum, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lCtrlChannelCount)
            DllCXGetSampleDataInfo(lhandler, lTriggerNo, trigTime, trig_msec, interval, lValidDataCount, channelNum, lAlarmNum, lAlarmLevels)
            sSampleRate = interval.ToString
            sTimeCorrect = timeChangeCnt.ToString
            ConvertRecorderTimeInSecToDateTime(startTime, startmsec, Nothing, 0, timeChangeCnt, sDate, sTimeMsec, sStartTimeEasy)
            sStartTime = sDate & " " & sTimeMsec
            ConvertRecorderTimeInSecToDateTime(endTime, endmsec, Nothing, 0, timeChangeCnt, sDate, sTimeMsec, sEndTimeEasy)
            sEndTime = sDate & " " & sTimeMsec
            ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, Nothing, 0, timeChangeCnt, sTriggerDate, sTriggerTime)
            sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            CXGetBatchInfo(lhandler, sFileName, 0, s, 0, s, sStartedBy, sStartUser, sStoppedBy, sStopUser, s, s, s, 0)
            DllCXGetUserNum(lhandler, lUserInfo)
            CXGetGroupInfo(lhandler, sFileName, arGroupName, arGroupChannelCount, Nothing)
            If arGroupName IsNot Nothing Then
                lGroupNum = arGroupName.Length
                lChInGrpNum = arGroupChannelCount.Max
                sGroupName = String.Join(" - ", arGroupName)
            End If
            DllCXGetMessageNum(lhandler, lEventNum)
            lAlarmON = 0
            For x As Integer = 0 To lAlarmNum - 1
                If fkt_CXReadAlarm(lhandler, x).sAlarmAction = "ON" Then lAlarmON += 1
            Next
            DllCXGetCtrlModeNum(lhandler, lCtrlEventNum)
            DllCXGetTPVEventNum(lhandler, lPVEventNum)
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the header through CXGetInfo (which opens and closes the file), lists it in the list
    ''' box, with "File damaged!" first when the CRC check failed, and returns the name/value pairs.
    ''' On error the debug text goes into the list box and Nothing comes back, as in
    ''' fkt_ReadDXADVFileInfo.
    ''' </summary>
    Friend Function fkt_ReadCXFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        Dim sbDebug As New StringBuilder
        sbDebug.Append("DllCXFileAccess.fkt_ReadCXFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        Try
            Dim lhandler As Integer
            If DllCXopenReadFile(sFileName, lhandler) <> 0 Then Throw New IO.IOException("DllCXopenReadFile cannot read " & sFileName)
            DllCXcloseReadFile(lhandler)
            Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lCtrlChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lCtrlEventNum, lPVEventNum As Integer
            Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sGroupName, sStartTimeEasy, sEndTimeEasy As String
            CXGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lCtrlChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lCtrlEventNum, lPVEventNum, sStartTimeEasy, sEndTimeEasy)
            Dim arData(,) As String = {{"sFileType", sFileType}, {"sDeviceType", sDeviceType}, {"sSerialNo", sSerialNo}, {"sFileMessage", sFileMessage},
                                       {"lMeasChannelCount", lMeasChannelCount}, {"lMathChannelCount", lMathChannelCount}, {"lExtChannelCount", lExtChannelCount}, {"lCtrlChannelCount", lCtrlChannelCount},
                                       {"sSampleRate", sSampleRate}, {"lValidDataCount", lValidDataCount}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime},
                                       {"sStartTimeEasy", sStartTimeEasy}, {"sEndTimeEasy", sEndTimeEasy}, {"sTriggerDateTime", sTriggerDateTime},
                                       {"sTimeCorrect", sTimeCorrect}, {"sStartedBy", sStartedBy & " " & sStartUser}, {"sStoppedBy", sStoppedBy & " " & sStopUser},
                                       {"sGroupName", sGroupName}, {"lAlarmNum", lAlarmNum}, {"lEventNum", lEventNum}, {"lCtrlEventNum", lCtrlEventNum}, {"lPVEventNum", lPVEventNum}}
            Dim arLabel() As String = {"File Type", "Device Type", "Serial No", "File Message", "Meas. Ch. Count", "Math Ch. Count", "Ext. Ch. Count", "Ctrl. Ch. Count",
                                       "Sampling Int.", "Data Count", "Start Time", "End Time", "", "", "Trigger", "Time Correct.", "Started by", "Stopped by",
                                       "Group Name", "Alarm Num.", "Event Num.", "Ctrl. Mode Num.", "PV Event Num."}
            Return fkt_ShowFileInfo(obj_lstview, lCRCStatus, arLabel, arData)
        Catch ex As Exception
            Return fkt_ShowFileInfoError(obj_lstview, sbDebug, ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills the report tags from the header, as DXADVGetFileElements does: ti_F the file message,
    ''' ti_R the device type, ti_S the serial number, ti_C the file number, the date and time tags
    ''' from the start time, ti_1 to ti_36 the group names and, of an active batch, ti_B its name,
    ''' ti_L to ti_LLLL its lot number and ti_C1 to ti_C3 its three batch levels (comments). Returns
    ''' the two-column array of tag name and value; after an error only the ti_O and ti_B pairs.
    ''' </summary>
    Friend Function CXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetFileElements").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim deviceType As New VB6.FixedLengthString(20)
        Dim lCRCStatus, lBlockNum, lBatchFlag, lLotNo As Integer
        Dim s As String = "", sBatchName As String = "", sLevel1 As String = "", sLevel2 As String = "", sLevel3 As String = ""
        Dim arGroupName() As String = Nothing
        Try
            sub_clearFormatTags()
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            comment.Value = ""
            DllCXGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lBlockNum)
            ti_F = fkt_StrFilter(comment.Value, sTextChars, True)
            ti_R = fkt_StrFilter(deviceType.Value, sTextChars, True)
            ti_S = fkt_StrFilter(serialNo.Value, sTextChars, True)
            ti_C = FileNo.ToString
            Dim dStart As Date = DisplayTimeCX(startTime, startmsec)
            CXGetGroupInfo(lhandler, sFileName, arGroupName, Nothing, Nothing)
            CXGetBatchInfo(lhandler, sFileName, lBatchFlag, sBatchName, lLotNo, s, s, s, s, s, sLevel1, sLevel2, sLevel3, 0)
            sub_SetFormatTags(dStart.Year, dStart.Month, dStart.Day, dStart.Hour, dStart.Minute, dStart.Second, arGroupName, lBatchFlag, sBatchName, lLotNo, sLevel1, sLevel2, sLevel3)
            If lhandle = 0 Then DllCXcloseReadFile(lhandler)
            Return fkt_FormatTags()
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            If lhandle = 0 Then DllCXcloseReadFile(lhandler)
            Return {{"ti_O", ""}, {"ti_B", ti_B}}
        End Try
    End Function

    ''' <summary>
    ''' Reads the batch as DXADVGetBatchInfo does: start and stop action ([KEY], [REMOTE], ...) and
    ''' user always; with the batch flag set also its name and lot number, every batch comment (one
    ''' list row each, numbered from 1; the first three are the levels sBatchLevel1 to 3, and
    ''' lBatchCommentCount is their number) and every description (one row each, numbered from 1;
    ''' the title of the first is sBatchApplication). Errors are logged and the rows read so far
    ''' come back.
    ''' </summary>
    Friend Function CXGetBatchInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchLevel1 As String, ByRef sBatchLevel2 As String, ByRef sBatchLevel3 As String, ByRef lBatchCommentCount As Integer) As List(Of cls_ListBatchData)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetBatchInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim llistdata As New List(Of cls_ListBatchData)
        Dim lhandler As Integer = lHandle
        Dim startAction, stopAction, batchValidFlag, lLotNoDigit, lCmtTime, lCmtMsec As Integer
        Try
            If lHandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            startUser.Value = ""
            stopUser.Value = ""
            DllCXGetBatchInfo(lhandler, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
            sBatchStartUser = fkt_StrFilter(startUser.Value, sTextChars, True)
            sBatchstartAction = fkt_CXBatchAction(startAction)
            sBatchStopUser = fkt_StrFilter(stopUser.Value, sTextChars, True)
            sBatchstopAction = fkt_CXBatchAction(stopAction)
            lBatchFlag = batchValidFlag
            If batchValidFlag <> 0 Then
                batchName.Value = ""
                DllCXGetBatchNames(lhandler, batchName.Value, lBatchNo, lLotNoDigit)
                sBatchName = fkt_StrFilter(batchName.Value, sTextChars, True)
                lBatchCommentCount = DllCXGetBatchCommentNum(lhandler)
                Dim arLevel() As String = {"", "", ""}
                For k As Integer = 0 To lBatchCommentCount - 1
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = lLotNoDigit, .sBatchName = sBatchName, .lBatchCommentNo = k + 1, .sbatchText = "", .sBatchTextTitel = ""}
                    comment.Value = ""
                    userName.Value = ""
                    DllCXGetBatchComment(lhandler, k, lCmtTime, lCmtMsec, userName.Value, comment.Value)
                    ConvertRecorderTimeInSecToDateTime(lCmtTime, lCmtMsec, Nothing, 0, timeChangeCnt, ldata.sBatchCommentDate, "", ldata.sBatchCommentTime)
                    ldata.sbatchCoomentUser = fkt_StrFilter(userName.Value, sTextChars, True)
                    ldata.lBatchCommentTimeInSec = lCmtTime
                    ldata.lBatchCommentTimeInMSec = lCmtMsec
                    ldata.sBatchComment = fkt_StrFilter(comment.Value, sTextChars, True)
                    If k < 3 Then arLevel(k) = ldata.sBatchComment
                    llistdata.Add(ldata)
                Next
                sBatchLevel1 = arLevel(0)
                sBatchLevel2 = arLevel(1)
                sBatchLevel3 = arLevel(2)
                For k As Integer = 0 To DllCXGetBatchDescriptionNum(lhandler) - 1
                    title.Value = ""
                    text.Value = ""
                    DllCXGetBatchDescription(lhandler, k, title.Value, text.Value)
                    llistdata.Add(New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = lLotNoDigit, .sBatchName = sBatchName, .sbatchCoomentUser = "", .sBatchCommentDate = "", .sBatchCommentTime = "", .sBatchComment = "",
                                                              .lBatchTextNo = k + 1, .sbatchText = fkt_StrFilter(text.Value, sTextChars, True), .sBatchTextTitel = fkt_StrFilter(title.Value, sTextChars, True)})
                    If k = 0 Then sBatchApplication = llistdata.Last.sBatchTextTitel
                Next
            End If
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllCXcloseReadFile(lhandler)
        Return llistdata
    End Function

    ''' <summary>
    ''' Reads channel chIndex (0-based, measurement, control, math and external channels in file
    ''' order) as DXADVGetChDataInfo does; the channel number is Val of the digits of its name.
    ''' lChannelType is 0 measurement, 1 math, 2 external, 3 control channel.
    ''' </summary>
    Friend Sub CXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetChDataInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Try
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            tag.Value = ""
            Unit.Value = ""
            DllCXGetChannelInfo(lhandler, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
            lChannelType = chType
            sChannelName = fkt_StrFilter(chname.Value, sTextChars, True)
            iChannelNo = CShort(Val(fkt_StrFilter(sChannelName, "0123456789", True)))
            sChannelTag = fkt_StrFilter(tag.Value, sTextChars, True)
            sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)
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
        If lhandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads alarm alarmNo (0-based) of an open handle, after its connection info: channel name and
    ''' number, level (flags 1, 2, 4, 8 give levels 1 to 4, 16 gives 1234), type, action (ON while
    ''' the alarm is still on, else OFF or ACK, whichever came last), start and end with their data
    ''' numbers, times and recorder seconds, and through the optional outputs its acknowledge: data
    ''' number, date, time with milliseconds, how it was given (as an event's entry) and the user
    ''' flag. An end or acknowledge that did not happen has number -1 and empty texts.
    ''' </summary>
    Private Function fkt_CXReadAlarm(ByVal lhandler As Integer, ByVal x As Integer, Optional ByRef lAckNo As Integer = 0, Optional ByRef sAckDate As String = "", Optional ByRef sAckTime As String = "", Optional ByRef sAckAction As String = "", Optional ByRef sAckUserFlag As String = "") As cls_ListAlarmValues
        Dim lChIndex, lStartNo, lStartTime, lStartMsec, lLevel, lType, lAction, lEndNo, lEndTime, lEndMsec, lAckTime, lAckMsec, lAckAction, lAckUserFlag As Integer
        Dim a As New cls_ListAlarmValues With {.alarmNo = x, .sAlarmEndDate = "", .sAlarmEndTime = "", .sAlarmEndTimeWithMsec = ""}
        DllCXGetAlarmEventData(lhandler, x, lChIndex, lStartNo, lStartTime, lStartMsec, lLevel, lType, lAction, lEndNo, lEndTime, lEndMsec, lAckNo, lAckTime, lAckMsec, lAckAction, lAckUserFlag)
        DllCXGetChannelInfo(lhandler, lChIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
        a.sAlarmChannelName = fkt_StrFilter(chname.Value, sTextChars, True)
        a.lAlarmChannelNo = Val(fkt_StrFilter(a.sAlarmChannelName, "0123456789", True))
        Select Case lLevel
            Case 1, 2
                a.lAlarmLevel = lLevel
            Case 4
                a.lAlarmLevel = 3
            Case 8
                a.lAlarmLevel = 4
            Case 16
                a.lAlarmLevel = 1234
            Case Else
                a.lAlarmLevel = 0
        End Select
        a.sAlarmType = fkt_CXAlarmType(lType, a.sAlarmTypeShort)
        Select Case lAction
            Case 1
                a.sAlarmAction = "ON"
            Case 2
                a.sAlarmAction = "OFF"
            Case 3
                a.sAlarmAction = "ACK"
            Case Else
                a.sAlarmAction = "UNKNOWN"
        End Select
        a.lAlarmStartNo = lStartNo
        ConvertRecorderTimeInSecToDateTime(lStartTime, lStartMsec, Nothing, 0, timeChangeCnt, a.sAlarmStartDate, a.sAlarmStartTimeWithMsec, a.sAlarmStartTime, "", "", a.lAlarmStartTimeInSec)
        a.lAlarmEndNo = lEndNo
        If lEndNo >= 0 Then ConvertRecorderTimeInSecToDateTime(lEndTime, lEndMsec, Nothing, 0, timeChangeCnt, a.sAlarmEndDate, a.sAlarmEndTimeWithMsec, a.sAlarmEndTime, "", "", a.lAlarmEndTimeInSec)
        sAckDate = ""
        sAckTime = ""
        sAckAction = ""
        If lAckNo >= 0 Then
            ConvertRecorderTimeInSecToDateTime(lAckTime, lAckMsec, Nothing, 0, timeChangeCnt, sAckDate, sAckTime)
            sAckAction = fkt_CXEntry(lAckAction)
        End If
        sAckUserFlag = lAckUserFlag.ToString
        Return a
    End Function

    ''' <summary>
    ''' Reads alarm alarmNo (0-based) with its end and acknowledge; sAlarmStartTime, sAlarmEndTime
    ''' and sAlarmAckTime are times with milliseconds. An alarm number outside the file's alarms
    ''' leaves the outputs as they were.
    ''' </summary>
    Friend Sub CXGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, ByRef sAlarmAckAction As String, ByRef sAlarmAckUserFlag As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetAlarmInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Try
            If lHandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            DllCXGetSampleDataInfo(lhandler, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmNum, alarmLevelNum)
            If alarmNo >= 0 AndAlso alarmNo < alarmNum Then
                With fkt_CXReadAlarm(lhandler, alarmNo, lAlarmAckNo, sAlarmAckDate, sAlarmAckTime, sAlarmAckAction, sAlarmAckUserFlag)
                    lAlarmChannelNo = .lAlarmChannelNo
                    lAlarmStartNo = .lAlarmStartNo
                    sAlarmStartDate = .sAlarmStartDate
                    sAlarmStartTime = .sAlarmStartTimeWithMsec
                    sAlarmType = .sAlarmType
                    sAlarmTypeShort = .sAlarmTypeShort
                    lAlarmLevel = .lAlarmLevel
                    sAlarmAction = .sAlarmAction
                    lAlarmEndNo = .lAlarmEndNo
                    sAlarmEndDate = .sAlarmEndDate
                    sAlarmEndTime = .sAlarmEndTimeWithMsec
                End With
            End If
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Returns one entry per alarm, in file order, with start and end (see fkt_CXReadAlarm).
    ''' bDemoVersion defaults to True and then masks the texts of every fifth alarm (0, 5, ...) with
    ''' "DEMO", as DXADVGetAlarmInfoEx does; callers pass False for unmasked data. Errors are logged
    ''' and the entries read so far come back.
    ''' </summary>
    Friend Function CXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetAlarmInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstAlarms As New List(Of cls_ListAlarmValues)
        Dim lhandler As Integer = CInt(lhandle)
        Try
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            DllCXGetSampleDataInfo(lhandler, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmNum, alarmLevelNum)
            For x As Integer = 0 To alarmNum - 1
                Dim a As cls_ListAlarmValues = fkt_CXReadAlarm(lhandler, x)
                If bDemoVersion And x Mod 5 = 0 Then
                    a.sAlarmAction = "DEMO"
                    a.sAlarmChannelName = "DEMO"
                    a.sAlarmEndDate = "DEMO"
                    a.sAlarmEndTime = "DEMO"
                    a.sAlarmStartDate = "DEMO"
                    a.sAlarmStartTime = "DEMO"
                    a.sAlarmType = "DEMO"
                    a.sAlarmTypeShort = "DEMO"
                End If
                lstAlarms.Add(a)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllCXcloseReadFile(lhandler)
        Return lstAlarms
    End Function

    ''' <summary>
    ''' Reads message x (0-based) of an open handle, after its connection info, as
    ''' DXADVGetEventInfoEx does: message number from 1, text, user, how it was entered, date and
    ''' time (also with milliseconds), recorder seconds and seconds and milliseconds as one number,
    ''' the act date and time, and the group it was written to as lEventGroupID.
    ''' </summary>
    Private Function fkt_CXReadEvent(ByVal lhandler As Integer, ByVal x As Integer) As cls_ListEvents
        Dim e As New cls_ListEvents With {.EventNo = x}
        Dim dataIdx, msgNo, action, msgTime, msgmsec, actTime, actmsec As Integer
        Dim writeGroup As DXADVInt64
        userName.Value = ""
        msgStr.Value = ""
        DllCXGetMessage(lhandler, x, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)
        e.lEventScanNo = dataIdx
        e.lEventMessageNo = msgNo + 1
        e.sEventStr = Trim(fkt_StrFilter(msgStr.Value, sTextChars, True))
        e.sEventUser = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
        e.lEventUserInfo = action
        e.sEventActDataType = fkt_CXEntry(action)
        ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, Nothing, 0, timeChangeCnt, e.sEventDate, e.sEventTimeWithMsec, e.sEventTime)
        e.lTimeInSec = msgTime
        e.lTimeInMSec = CLng(msgTime.ToString & msgmsec.ToString("000"))
        ConvertRecorderTimeInSecToDateTime(actTime, actmsec, Nothing, 0, timeChangeCnt, e.sEventActDate, e.sEventActTime)
        e.lEventGroupID = writeGroup.low
        Return e
    End Function

    ''' <summary>
    ''' Reads message EventNo (0-based): sEventTime without milliseconds, sEventDataType how it was
    ''' entered, lEventGroupNo the group it was written to (0: all).
    ''' </summary>
    Friend Sub CXGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef lEventGroupNo As Integer)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetEventInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Try
            If lHandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            With fkt_CXReadEvent(lhandler, EventNo)
                lEventScanNo = .lEventScanNo
                sEventDate = .sEventDate
                sEventTime = .sEventTime
                sEventDataType = .sEventActDataType
                lEventMessageNo = .lEventMessageNo
                sEventStr = .sEventStr
                sEventUser = .sEventUser
                lEventGroupNo = .lEventGroupID
            End With
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Returns one entry per message, in index order (see fkt_CXReadEvent); sEventGroupName is the
    ''' name of the n-th group for group n, "ALL" for 0. As in DXADVGetEventInfoEx, bDemoVersion
    ''' masks nothing. Errors are logged and the entries read so far come back.
    ''' </summary>
    Friend Function CXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetEventInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstEvents As New List(Of cls_ListEvents)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lMessageNum As Integer
        Dim arGroupName() As String = Nothing
        Try
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            CXGetGroupInfo(lhandler, sFileName, arGroupName, Nothing, Nothing)
            DllCXGetMessageNum(lhandler, lMessageNum)
            For x As Integer = 0 To lMessageNum - 1
                Dim e As cls_ListEvents = fkt_CXReadEvent(lhandler, x)
                e.sEventGroupName = "ALL"
                If e.lEventGroupID > 0 AndAlso arGroupName IsNot Nothing AndAlso e.lEventGroupID <= arGroupName.Length Then e.sEventGroupName = arGroupName(e.lEventGroupID - 1)
                lstEvents.Add(e)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllCXcloseReadFile(lhandler)
        Return lstEvents
    End Function

    ''' <summary>
    ''' Fills the arrays with the values of the channels 1 to UBound(sChIndex) - 1 (the channel
    ''' numbers are in sChIndex; its last slot is not a channel), as DXADVGetMeasData does: row 0 of
    ''' dDatamin and dDatamax holds the channel number, rows 1 to iValidNum the min and max values
    ''' (event files: min only) as short (lChannelDataType 0) or long data, the log flags 4 and 5 as
    ''' 10 ^ (raw / 1000), divided by 10 ^ iDecPoint (AddDecimal); kind 3 stays raw (the caller scales
    ''' it with fkt_logvalue). sDataAlarmStatus gets each alarm byte as text. The caller hands in the
    ''' start in sTime(0) (milliseconds in the day), sTimeEasy(0) (its date) and sTimeMsec(0) (the
    ''' interval in ms); rows 0 to iValidNum of the time arrays get the start plus n intervals.
    ''' </summary>
    Friend Sub CXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
        Dim sb As New StringBuilder
        sb.Append("DllCXFileAccess.CXGetMeasData").AppendLine()
        sb.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim lSec, lMsec As Integer
        Try
            Dim sStartDate As String = sTimeEasy(0)
            Dim lDiffMsec As Integer = CInt(sTimeMsec(0).Replace(gl_sDecSeparator, ""))
            Dim lTimeMsec As Integer = CInt(sTime(0))
            Dim iData(iValidNum) As Short, lData(iValidNum) As Integer, bAlarm(iValidNum) As Byte
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            For lCh As Integer = 1 To UBound(sChIndex) - 1
                Dim bShort As Boolean = lChannelDataType(lCh) = 0
                For lMinMax As Integer = 0 To If(bEventFile, 0, 1)
                    Dim dData(,) As Double = If(lMinMax = 0, dDatamin, dDatamax)
                    If bShort Then DllCXGetShortData(lhandler, lCh - 1, 0, lMinMax, iValidNum, iData(0), lSec, lMsec) Else DllCXGetLongData(lhandler, lCh - 1, 0, lMinMax, iValidNum, lData(0), lSec, lMsec)
                    For i As Integer = 0 To iValidNum - 1
                        Dim dRaw As Double = If(bShort, iData(i), lData(i))
                        If bShort AndAlso (lArrayLinearScaleFlag(lCh) = 4 Or lArrayLinearScaleFlag(lCh) = 5) Then dRaw = 10 ^ (dRaw / 1000)
                        dData(i + 1, lCh) = AddDecimal(dRaw, iDecPoint(lCh))
                    Next
                Next
                DllCXGetAlarmData(lhandler, lCh - 1, 0, iValidNum, bAlarm(0))
                For i As Integer = 0 To iValidNum - 1
                    sDataAlarmStatus(i + 1, lCh) = bAlarm(i)
                Next
                dDatamin(0, lCh) = Val(sChIndex(lCh))
                dDatamax(0, lCh) = Val(sChIndex(lCh))
            Next
            For i As Integer = 0 To iValidNum
                fkt_MsecToTime(lTimeMsec, sStartDate, sDate(i), sTime(i), sTimeEasy(i), sTimeMsec(i), "")
                lTimeMsec += lDiffMsec
            Next
        Catch ex As Exception
            sb.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads num min (lMinMax 0) or max (1) values of channel lCh, whose info was read last, and
    ''' scales them as DXADVGetMeasDataEx does: short data of the log kinds 4 and 5 are
    ''' 10 ^ (raw / 1000), of kind 3 the raw value's share of the scale over the decades
    ''' (fkt_logvalue), everything else linear; each divided by 10 ^ decimals.
    ''' </summary>
    Private Function fkt_CXReadValues(ByVal lhandler As Integer, ByVal lCh As Integer, ByVal lMinMax As Integer, ByVal num As Integer) As Double()
        Dim iData(num) As Short, lData(num) As Integer, dValues(num) As Double
        Dim lSec, lMsec As Integer
        If dataType = 0 Then DllCXGetShortData(lhandler, lCh, 0, lMinMax, num, iData(0), lSec, lMsec) Else DllCXGetLongData(lhandler, lCh, 0, lMinMax, num, lData(0), lSec, lMsec)
        For i As Integer = 0 To num - 1
            If dataType <> 0 Then
                dValues(i) = lData(i) / 10 ^ decPnt
            ElseIf linScl = 4 Or linScl = 5 Then
                dValues(i) = 10 ^ (iData(i) / 1000) / 10 ^ decPnt
            ElseIf linScl = 3 Then
                dValues(i) = fkt_logvalue(iData(i) / 10 ^ decPnt, logMax, logMin, min / 10 ^ decPnt, max / 10 ^ decPnt)
            Else
                dValues(i) = iData(i) / 10 ^ decPnt
            End If
        Next
        Return dValues
    End Function

    ''' <summary>
    ''' Reads the selected channels of a recorder file and returns one entry per channel and sample,
    ''' ordered by channel and then by sample, as DXADVGetMeasDataEx does. Channels are chosen by
    ''' number: all without lists, else those in sIncludeChannel, else all but those in
    ''' sExcludeChannel (the exclude list wins when both are given). Display data (file type not
    ''' ending in hex 1) give min and max values, event data one value as both. sDate, sTime,
    ''' sTimeEasy and sTimeMsec are resized and filled with the times of the samples.
    ''' bDemoVersion defaults to True and then blanks samples 0, 5, 10, ... (values 0, dates and
    ''' times "DEMO"); callers pass False to get every sample. Errors are logged and the entries read
    ''' so far come back.
    ''' </summary>
    Friend Function CXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Dim sb As New StringBuilder
        sb.Append("DllCXFileAccess.CXGetMeasDataEx").AppendLine()
        sb.Append(sFileName).AppendLine()
        Dim lstMeasurementValues As New List(Of cls_ListMeasurementValues)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lSec, lMsec As Integer
        Try
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            Dim bMinMax As Boolean = Right(Hex(fileType), 1) <> "1"
            DllCXGetSampleDataInfo(lhandler, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmNum, alarmLevelNum)
            DllCXGetChannelNumInfo(lhandler, totalNum, measChNum, mathChNum, extChNum, ctrlChNum)
            ReDim sDate(dataNum), sTime(dataNum), sTimeEasy(dataNum), sTimeMsec(dataNum)
            Dim sDateTime(dataNum) As String, lTimeInSec(dataNum) As Integer, lTimeInMSec(dataNum) As Integer
            Dim iData(dataNum) As Short, bAlarm(dataNum) As Byte
            ' The times are those of the first channel's samples; every channel shares them.
            For i As Integer = 0 To dataNum - 1
                DllCXGetShortData(lhandler, 0, i, 0, 1, iData(0), lSec, lMsec)
                ConvertRecorderTimeInSecToDateTime(lSec, lMsec, Nothing, 0, timeChangeCnt, sDate(i), sTime(i), sTimeEasy(i), sDateTime(i), sTimeMsec(i), lTimeInSec(i))
                lTimeInMSec(i) = lMsec
            Next
            For lCh As Integer = 0 To measChNum + ctrlChNum + mathChNum + Math.Max(extChNum, 0) - 1
                DllCXGetChannelInfo(lhandler, lCh, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
                Dim sName As String = fkt_StrFilter(chname.Value, sTextChars, True)
                Dim sNo As String = Val(fkt_StrFilter(sName, "0123456789", True)).ToString
                If Not IsNothing(sExcludeChannel) Then
                    If clsConvert.ConvArray2ListObject(sExcludeChannel).Contains(sNo) Then Continue For
                ElseIf Not IsNothing(sIncludeChannel) Then
                    If Not clsConvert.ConvArray2ListObject(sIncludeChannel).Contains(sNo) Then Continue For
                End If
                Dim dMin() As Double = fkt_CXReadValues(lhandler, lCh, 0, dataNum)
                Dim dMax() As Double = If(bMinMax, fkt_CXReadValues(lhandler, lCh, 1, dataNum), dMin)
                DllCXGetAlarmData(lhandler, lCh, 0, dataNum, bAlarm(0))
                For i As Integer = 0 To dataNum - 1
                    ' The time strings are shared by all channels and returned ByRef, so a blanked
                    ' sample stays "DEMO" for the later channels and for the caller.
                    If bDemoVersion And i Mod 5 = 0 Then
                        dMin(i) = 0
                        dMax(i) = 0
                        sDate(i) = "DEMO"
                        sDateTime(i) = "DEMO"
                        sTime(i) = "DEMO"
                        sTimeEasy(i) = "DEMO"
                        bAlarm(i) = 0
                    End If
                    Dim oData As New cls_ListMeasurementValues With {.AlarmStatus = bAlarm(i), .Channel = CInt(sNo), .ChannelIndex = lCh, .ValueMin = dMin(i), .ValueMax = dMax(i), .DecPoint = decPnt,
                        .lTimeInSec = lTimeInSec(i), .lTimeInMSec = lTimeInMSec(i), .sDate = sDate(i), .sDateTime = sDateTime(i), .sTime = sTime(i), .sTimeEasy = sTimeEasy(i), .sTimeMsec = sTimeMsec(i),
                        .MeasurementIndex = i, .sChannelName = sName, .sChannelTAG = fkt_StrFilter(tag.Value, sTextChars, True), .sChannelTAGComment = fkt_StrFilter(tag.Value, sTextChars, True), .sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)}
                    If sDateTime(i) <> "DEMO" Then oData.dtDateTime = Date.Parse(sDateTime(i))
                    lstMeasurementValues.Add(oData)
                Next
            Next
        Catch ex As Exception
            sb.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllCXcloseReadFile(lhandler)
        Return lstMeasurementValues
    End Function

    ''' <summary>
    ''' Fills one entry per display group: its name, its channel count and its channel numbers (the
    ''' digits of each channel's name) each followed by a comma, e.g. "1,2,", as DXADVGetGroupInfo
    ''' does. Errors are logged; the arrays keep the groups read so far.
    ''' </summary>
    Friend Sub CXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetGroupInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim groupName As New VB6.FixedLengthString(20)
        Dim lGroupNum, lChNum, lChIndex As Integer
        Try
            If lhandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            DllCXGetGroupNum(lhandler, lGroupNum)
            For j As Integer = 0 To lGroupNum - 1
                ReDim Preserve arGroupName(j)
                ReDim Preserve arGroupChannelCount(j)
                ReDim Preserve arGroupChannel(j)
                groupName.Value = ""
                DllCXGetGroupInfo(lhandler, j, groupName.Value, lChNum)
                arGroupName(j) = fkt_StrFilter(groupName.Value, sTextChars, True)
                arGroupChannelCount(j) = lChNum
                arGroupChannel(j) = ""
                For k As Integer = 0 To lChNum - 1
                    DllCXGetGroupChannel(lhandler, j, k, lChIndex)
                    DllCXGetChannelInfo(lhandler, lChIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
                    arGroupChannel(j) &= Val(fkt_StrFilter(chname.Value, "0123456789", True)) & ","
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads control-mode record CtrlModeNo (0-based): its data number, date and time with
    ''' milliseconds, the program states run, hold, wait, advance and program exists, the loop's run
    ''' state and remote as "ON" or "OFF", its change-mode and status codes as text, its tag and the
    ''' comment.
    ''' </summary>
    Friend Sub CXGetCtrlModeInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal CtrlModeNo As Integer, ByRef lCtrlModeDataNo As Integer, ByRef sCtrlModeDate As String, ByRef sCtrlModeTime As String, ByRef sCtrlModeProgRun As String, ByRef sCtrlModeHold As String, ByRef sCtrlModeWait As String, ByRef sCtrlModeAdv As String, ByRef sCtrlModeProgExsit As String, ByRef lCtrlModeLoopNo As Integer, ByRef sCtrlModeRun As String, ByRef sCtrlModeChangeMode As String, ByRef sCtrlModeStatus As String, ByRef sCtrlModeTag As String, ByRef sCtrModeComment As String, ByRef sCtrlModeRemote As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetCtrlModeInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim lTime, lMsec, lProgRun, lHold, lWait, lAdv, lProgExsit, lRun, lChangeMode, lStatus, lRemote As Integer
        Try
            If lHandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            tag.Value = ""
            comment.Value = ""
            DllCXGetCtrlModeInfo(lhandler, CtrlModeNo, lCtrlModeDataNo, lTime, lMsec, lProgRun, lHold, lWait, lAdv, lProgExsit, lCtrlModeLoopNo, lRun, lChangeMode, lStatus, tag.Value, comment.Value, lRemote)
            ConvertRecorderTimeInSecToDateTime(lTime, lMsec, Nothing, 0, timeChangeCnt, sCtrlModeDate, sCtrlModeTime)
            sCtrlModeProgRun = If(lProgRun <> 0, "ON", "OFF")
            sCtrlModeHold = If(lHold <> 0, "ON", "OFF")
            sCtrlModeWait = If(lWait <> 0, "ON", "OFF")
            sCtrlModeAdv = If(lAdv <> 0, "ON", "OFF")
            sCtrlModeProgExsit = If(lProgExsit <> 0, "ON", "OFF")
            sCtrlModeRun = If(lRun <> 0, "ON", "OFF")
            sCtrlModeRemote = If(lRemote <> 0, "ON", "OFF")
            sCtrlModeChangeMode = lChangeMode.ToString
            sCtrlModeStatus = lStatus.ToString
            sCtrlModeTag = Trim(fkt_StrFilter(tag.Value, sTextChars, True))
            sCtrModeComment = Trim(fkt_StrFilter(comment.Value, sTextChars, True))
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads PV or time event EventNo (0-based): on and off data numbers, dates and times with
    ''' milliseconds (off -1 and empty texts while it is still on), its type as the alarm types
    ''' ("Absolute value High", ...), level, loop and kind ("PV event", "Time event").
    ''' </summary>
    Friend Sub CXGetTPVEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventOnDataNo As Integer, ByRef sEventOnDate As String, ByRef sEventOnTime As String, ByRef lEventOffDataNo As Integer, ByRef sEventOffDate As String, ByRef sEventOffTime As String, ByRef sEventType As String, ByRef lEventLevel As Integer, ByRef lEventLoopNo As Integer, ByRef sEventKind As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllCXFileAccess.CXGetTPVEventInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = lHandle
        Dim lOnTime, lOnMsec, lOffTime, lOffMsec, lType, lKind As Integer
        Try
            If lHandle = 0 Then DllCXopenReadFile(sFileName, lhandler)
            sub_CXReadCnctInfo(lhandler)
            DllCXGetTPVEventInfo(lhandler, EventNo, lEventOnDataNo, lOnTime, lOnMsec, lEventOffDataNo, lOffTime, lOffMsec, lType, lEventLevel, lEventLoopNo, lKind)
            ConvertRecorderTimeInSecToDateTime(lOnTime, lOnMsec, Nothing, 0, timeChangeCnt, sEventOnDate, sEventOnTime)
            sEventOffDate = ""
            sEventOffTime = ""
            If lEventOffDataNo >= 0 Then ConvertRecorderTimeInSecToDateTime(lOffTime, lOffMsec, Nothing, 0, timeChangeCnt, sEventOffDate, sEventOffTime)
            sEventType = fkt_CXAlarmType(lType)
            Select Case lKind
                Case 0
                    sEventKind = "PV event"
                Case 1
                    sEventKind = "Time event"
                Case Else
                    sEventKind = "unknown"
            End Select
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lHandle = 0 Then DllCXcloseReadFile(lhandler)
    End Sub

    ''' <summary>
    ''' Converts recorder seconds and milliseconds into text through DisplayTimeDXA: the CX times
    ''' count as those of the DX Advanced recorders.
    ''' </summary>
    Friend Function DisplayTimeCX(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Date
        Return DisplayTimeDXA(timeSec, timemsec, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    ''' <summary>
    ''' The alarm type table of DXADVGetAlarmInfoEx: the name and, in sTypeShort, the short form; an
    ''' unlisted code gives empty texts.
    ''' </summary>
    Private Function fkt_CXAlarmType(ByVal lType As Integer, Optional ByRef sTypeShort As String = "") As String
        Dim arType() As String = {"OFF", "Absolute value High", "Absolute value Low", "Difference High", "Difference Low", "Rate of change High", "Rate of change Low", "Delay High", "Delay Low"}
        Dim arShort() As String = {"O", "H", "L", "dH", "dL", "rH", "rL", "tH", "tL"}
        If lType < 0 OrElse lType >= arType.Length Then
            sTypeShort = ""
            Return ""
        End If
        sTypeShort = arShort(lType)
        Return arType(lType)
    End Function

    ''' <summary>
    ''' How a message (or an acknowledge) was entered, as in DXADVGetEventInfo.
    ''' </summary>
    Private Function fkt_CXEntry(ByVal lAction As Integer) As String
        Select Case lAction
            Case 0, 1
                Return "Key entry"
            Case 2
                Return "Remote entry"
            Case 3
                Return "Communication entry"
            Case 4
                Return "Event entry"
            Case Else
                Return "unknown"
        End Select
    End Function

    ''' <summary>
    ''' A batch start or stop action as in DXADVGetBatchInfo; an unknown code keeps its number.
    ''' </summary>
    Private Function fkt_CXBatchAction(ByVal lAction As Integer) As String
        Select Case lAction
            Case 1
                Return "[KEY]"
            Case 2
                Return "[REMOTE]"
            Case 3
                Return "[COMMUNICATION]"
            Case 4
                Return "[EVENT]"
            Case 5
                Return "[SYSTEM IN]"
            Case Else
                Return "[UNKNOWN-" & CStr(lAction) & "]"
        End Select
    End Function

End Module
