Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' These buffers are shared by every routine in this module. The library fills them ByRef, and
    ''' each call overwrites what the previous call left, so no routine may rely on them after
    ''' another has run.
    ''' </summary>
    Dim serialNo As VB6.FixedLengthString
    Dim startDataNo As DXADVInt64
    Dim endDataNo As DXADVInt64
    Dim startTime As Int32
    Dim startmsec As Int32
    Dim endTime As Int32
    Dim endmsec As Int32
    Dim fileType As Int32
    ''' <summary>
    ''' The comment times are converted with this count, so the connection info must be read before
    ''' the batch comments.
    ''' </summary>
    Dim timeChangeCnt As Int32
    Dim startFactor As Int32
    Dim endFactor As Int32
    Dim GUID() As Byte
    Dim FileNo As Int32
    Dim startAction As Int32
    Dim stopAction As Int32
    Dim startUser As VB6.FixedLengthString
    Dim stopUser As VB6.FixedLengthString
    ''' <summary>
    ''' Zero skips batch names, comments and descriptions, so those ByRef outputs keep whatever the
    ''' caller passed in.
    ''' </summary>
    Dim batchValidFlag As Int32
    Dim batchName As VB6.FixedLengthString
    Dim title As VB6.FixedLengthString
    Dim text As VB6.FixedLengthString
    Dim userName As VB6.FixedLengthString
    Dim comment As VB6.FixedLengthString
    ''' <summary>
    ''' Raw comment time as seconds plus milliseconds, kept in the list rows alongside the converted
    ''' date and time strings.
    ''' </summary>
    Dim CmtTime As Int32
    Dim Cmtmsec As Int32
    Dim chname As VB6.FixedLengthString
    ''' <summary>
    ''' Tag and unit are cleared before each channel read. If the library leaves a field unwritten,
    ''' a value from an earlier channel then cannot carry over.
    ''' </summary>
    Dim tag As VB6.FixedLengthString
    Dim Unit As VB6.FixedLengthString
    Dim min As Double
    Dim max As Double
    Dim Color As Int32
    Dim yAxis As Int32
    Dim mathChNum As Int32
    Dim totalNum As Int32
    Dim measChNum As Int32
    Dim extChNum As Int32
    Dim chType As Int32
    Dim dataType As Int32
    Dim decPnt As Int32
    Dim logMin As Int32
    Dim linScl As Int32
    Dim logMax As Int32
    Dim chIndex As Int32
    ''' <summary>
    ''' Shared loop counter for both the description loop and the channel loop.
    ''' </summary>
    Dim i As Int32

    ''' <summary>
    ''' The characters the readers keep of a text the library returns.
    ''' </summary>
    Friend Const sTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

    ''' <summary>
    ''' The module creates its buffers before any of its members is used.
    ''' </summary>
    Sub New()
        sub_DXAClearValues()
    End Sub

    ''' <summary>
    ''' Creates the shared text buffers, empty, with the sizes the library writes into them: serial
    ''' number and user names 20, comments, message and description text 50, batch name and
    ''' description title 32, channel name 16, tag 32, unit 8; and the 16-byte GUID buffer.
    ''' </summary>
    Friend Sub sub_DXAClearValues()
        serialNo = New VB6.FixedLengthString(20)
        GUID = New Byte(15) {}
        startUser = New VB6.FixedLengthString(20)
        stopUser = New VB6.FixedLengthString(20)
        userName = New VB6.FixedLengthString(20)
        signUserName = New VB6.FixedLengthString(20)
        comment = New VB6.FixedLengthString(50)
        signComment = New VB6.FixedLengthString(50)
        msgStr = New VB6.FixedLengthString(50)
        text = New VB6.FixedLengthString(50)
        batchName = New VB6.FixedLengthString(32)
        title = New VB6.FixedLengthString(32)
        chname = New VB6.FixedLengthString(16)
        tag = New VB6.FixedLengthString(32)
        Unit = New VB6.FixedLengthString(8)
    End Sub

    ''' <summary>
    ''' Reads the header into display strings and counts. With lhandle 0 the file is opened and
    ''' closed here. sFileType tells display data (min/max pairs; file type ending in hex 2) from
    ''' event data (ending in 1). Start, end and trigger come as date, time with milliseconds, time
    ''' and "date time.msec"; sSampleRate is the interval in ms, sTimeCorrect the number of time
    ''' changes, the conditions are the start and end factors. Started/stopped by and the users come
    ''' from the batch info, lUserInfo is the number of login users, lAlarmON the number of alarm
    ''' events that switch an alarm on, sGroupName joins the group names with " - " and lChInGrpNum
    ''' is the largest group. Errors are logged; outputs set before keep their values.
    ''' </summary>
    Friend Sub DXADVGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "", Optional ByRef lLogNum As Integer = 0, Optional ByRef lSignatureNum As Integer = 0)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXADVGetInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim deviceType As New VB6.FixedLengthString(20)
        Dim s As String = "", sEndDate As String = "", sEndTimeMsec As String = ""
        Dim arGroupName() As String = Nothing, arGroupChannelCount() As Integer = Nothing
        Try
            If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            sSerialNo = fkt_StrFilter(serialNo.Value, sTextChars, True)
            sFileType = fkt_FileTypeName(fileType)
            comment.Value = ""
            DllDXADVGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lBlockNum)
            sDeviceType = fkt_StrFilter(deviceType.Value, sTextChars, True)
            sFileMessage = fkt_StrFilter(comment.Value, sTextChars, True)
            DllDXADVGetChannelNumInfo(lhandler, totalNum, lMeasChannelCount, lMathChannelCount, lExtChannelCount)
            DllDXADVGetSampleDataInfo(lhandler, lTriggerNo, trigTime, trig_msec, interval, lValidDataCount, channelNum, lAlarmNum, lAlarmLevels)
            sSampleRate = interval.ToString
            sTimeCorrect = timeChangeCnt.ToString
            sStartingCond = startFactor.ToString
            sDividingCond = endFactor.ToString
            ConvertRecorderTimeInSecToDateTime(startTime, startmsec, Nothing, 0, timeChangeCnt, sStartDate, sStartTimeMsec, sStartTimeEasy)
            sStartTime = sStartDate & " " & sStartTimeMsec
            ConvertRecorderTimeInSecToDateTime(endTime, endmsec, Nothing, 0, timeChangeCnt, sEndDate, sEndTimeMsec, sEndTimeEasy)
            sEndTime = sEndDate & " " & sEndTimeMsec
            ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, Nothing, 0, timeChangeCnt, sTriggerDate, sTriggerTime)
            sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            DXADVGetBatchInfo(lhandler, sFileName, 0, s, 0, s, s, s, s, sStartedBy, sStartUser, sStoppedBy, sStopUser, s, s, s, s, s, s, s, s, s, s, s, s, s, s)
            DllDXADVGetUserNum(lhandler, lUserInfo)
            DXADVGetGroupInfo(lhandler, sFileName, arGroupName, arGroupChannelCount, Nothing)
            If arGroupName IsNot Nothing Then
                lGroupNum = arGroupName.Length
                lChInGrpNum = arGroupChannelCount.Max
                sGroupName = String.Join(" - ", arGroupName)
            End If
            DllDXADVGetMessageNum(lhandler, lEventNum)
            lAlarmON = 0
            For x As Integer = 0 To lAlarmNum - 1
                DllDXADVGetAlarmEventData(lhandler, x, chIndex, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)
                If alarmaction = 1 Then lAlarmON += 1
            Next
            DllDXADVGetLogNum(lhandler, lLogNum)
            DllDXADVGetSignatureNum(lhandler, lSignatureNum)
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXADVCloseFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the header through DXADVGetInfo (which opens and closes the file), lists it in the list
    ''' box, with "File damaged!" first when the CRC check failed, and returns the name/value pairs.
    ''' On error the debug text goes into the list box and Nothing comes back, as in
    ''' fkt_ReadMXFileInfo.
    ''' </summary>
    Friend Function fkt_ReadDXADVFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        Dim sbDebug As New StringBuilder
        sbDebug.Append("DllDXADVFileAccess.fkt_ReadDXADVFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        Try
            Dim lhandler As Integer
            If DllDXADVOpenReadFile(sFileName, lhandler) <> 0 Then Throw New IO.IOException("DllDXADVOpenReadFile cannot read " & sFileName)
            DllDXADVCloseFile(lhandler)
            Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lLogNum, lSignatureNum As Integer
            Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy As String
            DXADVGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, lLogNum, lSignatureNum)
            Dim arData(,) As String = {{"sFileType", sFileType}, {"sDeviceType", sDeviceType}, {"sSerialNo", sSerialNo}, {"sFileMessage", sFileMessage},
                                       {"lMeasChannelCount", lMeasChannelCount}, {"lMathChannelCount", lMathChannelCount}, {"lExtChannelCount", lExtChannelCount},
                                       {"sSampleRate", sSampleRate}, {"lValidDataCount", lValidDataCount}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime},
                                       {"sStartTimeEasy", sStartTimeEasy}, {"sEndTimeEasy", sEndTimeEasy}, {"sTriggerDateTime", sTriggerDateTime},
                                       {"sTimeCorrect", sTimeCorrect}, {"sStartedBy", sStartedBy & " " & sStartUser}, {"sStoppedBy", sStoppedBy & " " & sStopUser},
                                       {"sGroupName", sGroupName}, {"lAlarmNum", lAlarmNum}, {"lEventNum", lEventNum}, {"lLogNum", lLogNum}, {"lSignatureNum", lSignatureNum}}
            Dim arLabel() As String = {"File Type", "Device Type", "Serial No", "File Message", "Meas. Ch. Count", "Math Ch. Count", "Ext. Ch. Count",
                                       "Sampling Int.", "Data Count", "Start Time", "End Time", "", "", "Trigger", "Time Correct.", "Started by", "Stopped by",
                                       "Group Name", "Alarm Num.", "Event Num.", "Log Num.", "Sign Num."}
            Return fkt_ShowFileInfo(obj_lstview, lCRCStatus, arLabel, arData)
        Catch ex As Exception
            Return fkt_ShowFileInfoError(obj_lstview, sbDebug, ex)
        End Try
    End Function

    ''' <summary>
    ''' Fills the report tags from the header, as GXGetFileElements does: ti_F the file message, ti_R
    ''' the device type, ti_S the serial number, ti_C the file number, the date and time tags from
    ''' the start time, ti_1 to ti_36 the group names and, of an active batch, ti_B its name, ti_L to
    ''' ti_LLLL its lot number and ti_C1 to ti_C3 its three comments. Returns the two-column array of
    ''' tag name and value; after an error only the ti_O and ti_B pairs.
    ''' </summary>
    Friend Function DXADVGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXADVGetFileElements").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim deviceType As New VB6.FixedLengthString(20)
        Dim lYear, lMonth, lDay, lHour, lMinute, lSecond, lCRCStatus, lBlockNum, lBatchFlag, lLotNo As Integer
        Dim s As String = "", sBatchName As String = "", sComment1 As String = "", sComment2 As String = "", sComment3 As String = ""
        Dim arGroupName() As String = Nothing
        Try
            sub_clearFormatTags()
            If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            comment.Value = ""
            DllDXADVGetFileInfo(lhandler, deviceType.Value, comment.Value, lCRCStatus, lBlockNum)
            ti_F = fkt_StrFilter(comment.Value, sTextChars, True)
            ti_R = fkt_StrFilter(deviceType.Value, sTextChars, True)
            ti_S = fkt_StrFilter(serialNo.Value, sTextChars, True)
            ti_C = FileNo.ToString
            DllDXADVtoDateTime(startTime, lYear, lMonth, lDay, lHour, lMinute, lSecond)
            DXADVGetGroupInfo(lhandler, sFileName, arGroupName, Nothing, Nothing)
            DXADVGetBatchInfo(lhandler, sFileName, lBatchFlag, sBatchName, lLotNo, s, sComment1, sComment2, sComment3, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s)
            sub_SetFormatTags(lYear, lMonth, lDay, lHour, lMinute, lSecond, arGroupName, lBatchFlag, sBatchName, lLotNo, sComment1, sComment2, sComment3)
            If lhandle = 0 Then DllDXADVCloseFile(lhandler)
            Return fkt_FormatTags()
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            If lhandle = 0 Then DllDXADVCloseFile(lhandler)
            Return {{"ti_O", ""}, {"ti_B", ti_B}}
        End Try
    End Function

    ''' <summary>
    ''' Reads alarm event alarmNo (0-based) through DXADVGetAlarmInfoEx, with its channel number,
    ''' level, type and action tables; sAlarmStartTime is the time with milliseconds. An alarm number
    ''' outside the file's alarms leaves the outputs as they were.
    ''' </summary>
    Friend Sub DXADVGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)
        Dim lstAlarms As List(Of cls_ListAlarmValues) = DXADVGetAlarmInfoEx(lhandle, sFileName, False)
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
    ''' Fills one entry per display group: its name, its channel count and its channel numbers (the
    ''' digits of each channel's name) each followed by a comma, e.g. "1,2,". With lhandle 0 the file
    ''' is opened and closed here. Errors are logged; the arrays keep the groups read so far.
    ''' </summary>
    Friend Sub DXADVGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXADVGetGroupInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler As Integer = CInt(lhandle)
        Dim groupName As New VB6.FixedLengthString(20)
        Dim lGroupNum, lChNum, lChIndex As Integer
        Try
            If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetGroupNum(lhandler, lGroupNum)
            For j As Integer = 0 To lGroupNum - 1
                ReDim Preserve arGroupName(j)
                ReDim Preserve arGroupChannelCount(j)
                ReDim Preserve arGroupChannel(j)
                groupName.Value = ""
                DllDXADVGetGroupInfo(lhandler, j, groupName.Value, lChNum)
                arGroupName(j) = fkt_StrFilter(groupName.Value, sTextChars, True)
                arGroupChannelCount(j) = lChNum
                arGroupChannel(j) = ""
                For k As Integer = 0 To lChNum - 1
                    DllDXADVGetGroupChannel(lhandler, j, k, lChIndex)
                    DllDXADVGetChannelInfo(lhandler, lChIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
                    arGroupChannel(j) &= Val(fkt_StrFilter(chname.Value, "0123456789", True)) & ","
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXADVCloseFile(lhandler)
    End Sub

    ''' <summary>
    ''' Reads the recorder's login users into the arrays, one entry each: name, user ID and
    ''' password. Opens and closes the file itself. True when users were read; False when the file
    ''' has none or reading failed (logged).
    ''' </summary>
    Friend Function DXAdvGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXAdvGetUserInfo").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lhandler, lUserNum As Integer
        Dim userID As New VB6.FixedLengthString(20), userPW As New VB6.FixedLengthString(20)
        Try
            DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetUserNum(lhandler, lUserNum)
            ReDim sUserName(lUserNum - 1), sUserID(lUserNum - 1), sUserPW(lUserNum - 1)
            For k As Integer = 0 To lUserNum - 1
                userName.Value = ""
                userID.Value = ""
                userPW.Value = ""
                DllDXADVGetUserInfo(lhandler, k, userName.Value, userID.Value, userPW.Value)
                sUserName(k) = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
                sUserID(k) = Trim(fkt_StrFilter(userID.Value, sTextChars, True))
                sUserPW(k) = Trim(fkt_StrFilter(userPW.Value))
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            lUserNum = 0
        End Try
        DllDXADVCloseFile(lhandler)
        Return lUserNum > 0
    End Function

    ''' <summary>
    ''' Returns one entry per record of the recorder's operation log, in file order: LogNo from 1,
    ''' the factor (how the operation was given, as for the batch start and stop actions), user,
    ''' detail text, time strings, recorder seconds and seconds and milliseconds as one number. With
    ''' lhandle 0 the file is opened and closed here. As in DXADVGetSignEx, bDemoVersion masks
    ''' nothing. Errors are logged and the records read so far come back.
    ''' </summary>
    Friend Function DXADVGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXADVGetLogInfoEx").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstLog As New List(Of cls_ListLog)
        Dim lhandler As Integer = lhandle
        Dim lLogNum, lFactor, lLogTime, lLogMsec As Integer
        Try
            If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetCnctInfo(lhandler, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            DllDXADVGetLogNum(lhandler, lLogNum)
            For k As Integer = 0 To lLogNum - 1
                Dim clsLogEntry As New cls_ListLog
                userName.Value = ""
                comment.Value = ""
                DllDXADVGetLogInfo(lhandler, k, lFactor, userName.Value, comment.Value, lLogTime, lLogMsec)
                clsLogEntry.LogNo = k + 1
                clsLogEntry.lLogFactor = lFactor
                clsLogEntry.sLogUser = Trim(fkt_StrFilter(userName.Value, sTextChars, True))
                clsLogEntry.sLogDetail = Trim(fkt_StrFilter(comment.Value, sTextChars, True))
                ConvertRecorderTimeInSecToDateTime(lLogTime, lLogMsec, Nothing, 0, timeChangeCnt, clsLogEntry.sLogDate, clsLogEntry.sLogTimeWithMsec, clsLogEntry.sLogTime)
                clsLogEntry.lTimeInSec = lLogTime
                clsLogEntry.lTimeInMSec = CLng(lLogTime.ToString & lLogMsec.ToString("000"))
                lstLog.Add(clsLogEntry)
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXADVCloseFile(lhandler)
        Return lstLog
    End Function

    ''' <summary>
    ''' Returns the calibration correction points of the selected channels, one entry per channel
    ''' and point: channel number (digits of the name) and name, correction mode, point number from
    ''' 1, and input and output value in the channel's unit (raw / 10 ^ decimals). Channels are
    ''' chosen by number as in DXADVGetMeasDataEx: all without lists, else those in sIncludeChannel,
    ''' else all but those in sExcludeChannel (the exclude list wins when both are given). As in
    ''' DXADVGetSignEx, bDemoVersion masks nothing. With lhandle 0 the file is opened and closed
    ''' here. Errors are logged and the entries read so far come back.
    ''' </summary>
    Friend Function DXADVGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXADVGetCC1Data").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim lstCC1 As New List(Of cls_ListCC1Data)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lCalibMode, lPointNum, lInput, lOutput As Integer
        Try
            If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetChannelNumInfo(lhandler, totalNum, measChNum, mathChNum, extChNum)
            For lCh As Integer = 0 To measChNum + mathChNum + Math.Max(extChNum, 0) - 1
                DllDXADVGetChannelInfo(lhandler, lCh, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
                Dim sName As String = fkt_StrFilter(chname.Value, sTextChars, True)
                Dim sNo As String = Val(fkt_StrFilter(sName, "0123456789", True)).ToString
                If Not IsNothing(sExcludeChannel) Then
                    If clsConvert.ConvArray2ListObject(sExcludeChannel).Contains(sNo) Then Continue For
                ElseIf Not IsNothing(sIncludeChannel) Then
                    If Not clsConvert.ConvArray2ListObject(sIncludeChannel).Contains(sNo) Then Continue For
                End If
                DllDXADVGetChannelCalibInfo(lhandler, lCh, lCalibMode, lPointNum)
                For p As Integer = 0 To lPointNum - 1
                    DllDXADVGetChannelCalibValue(lhandler, lCh, p, lInput, lOutput)
                    lstCC1.Add(New cls_ListCC1Data With {.iChannelNo = CInt(sNo), .sChannelName = sName, .iCalibMode = lCalibMode, .iCalibPointNo = p + 1,
                                                         .dInputValue = lInput / 10 ^ decPnt, .dOutputValue = lOutput / 10 ^ decPnt})
                Next
            Next
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXADVCloseFile(lhandler)
        Return lstCC1
    End Function

    ''' <summary>
    ''' Returns the recorder's setting commands kept in the file, one per line, and writes that text
    ''' to sExportFilename when a name is given. With lhandle 0 the file is opened and closed here.
    ''' Errors are logged and the commands read so far come back.
    ''' </summary>
    Friend Function DXADVExportSettingCommand(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sExportFilename As String = "") As String
        Dim sBuild As New StringBuilder
        sBuild.Append("DllDXADVFileAccess.DXADVExportSettingCommand").AppendLine()
        sBuild.Append(sFileName).AppendLine()
        Dim sbCommands As New StringBuilder
        Dim command As New VB6.FixedLengthString(128)
        Dim lhandler As Integer = CInt(lhandle)
        Dim lSettingNum As Integer
        Try
            If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandler)
            DllDXADVGetSettingNum(lhandler, lSettingNum)
            For k As Integer = 0 To lSettingNum - 1
                command.Value = ""
                DllDXADVGetSetting(lhandler, k, command.Value)
                sbCommands.Append(Trim(fkt_StrFilter(command.Value))).AppendLine()
            Next
            If sExportFilename <> "" Then IO.File.WriteAllText(sExportFilename, sbCommands.ToString)
        Catch ex As Exception
            sBuild.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DllDXADVCloseFile(lhandler)
        Return sbCommands.ToString
    End Function

    ''' <summary>
    ''' Converts a recorder time in seconds and a separate millisecond value into text, as
    ''' DisplayTimeMX does, through this library's calendar split: sTimeMsec "007", sTime the long
    ''' time plus "." and those digits, sDateTime date and time. The returned Date has whole seconds.
    ''' </summary>
    Friend Function DisplayTimeDXA(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Date
        Dim dateYY, dateMM, dateDD, hourHH, minuteMM, secSS As Integer
        DllDXADVtoDateTime(timeSec, dateYY, dateMM, dateDD, hourHH, minuteMM, secSS)
        Dim d As New Date(dateYY, dateMM, dateDD, hourHH, minuteMM, secSS)
        sDate = d.ToShortDateString
        sTimeMsec = timemsec.ToString("000")
        sTimeEasy = d.ToLongTimeString
        sTime = sTimeEasy & "." & sTimeMsec
        sDateTime = sDate & " " & sTime
        Return d
    End Function

    ''' <summary>
    ''' The value of a channel on a log scale (scaling kind 3, as in DXADVGetMeasDataEx): the
    ''' value's share of the span from lMin to lMax, in the same unit, gives the decades above
    ''' dLogMin, so 1000 of the span 0 to 4000 over the decades 0 to 4 gives 10, and 0 of the span
    ''' -100 to 100 over the decades -3 to 1 gives 0.1.
    ''' </summary>
    Friend Function fkt_logvalue(ByRef dFileValue As Object, ByRef dLogMax As Integer, ByRef dLogMin As Integer, ByRef lMin As Double, ByRef lMax As Double) As Double
        Return (10 ^ ((CDbl(dFileValue) - lMin) / (lMax - lMin) * (dLogMax - dLogMin))) * (10 ^ dLogMin)
    End Function

    ''' <summary>
    ''' With lhandle 0 the file is opened and closed here; any other handle is used as given and
    ''' left open for the caller. The returned list holds three comment rows (numbered 1 to 3, text
    ''' fields blank), then one row per description (numbered from 1, comment fields blank). It
    ''' stays empty when the batch flag is zero. A handle outside the Int32 range makes CInt throw
    ''' before anything is opened, so the error is logged and an empty list comes back. Any other
    ''' exception is logged with its line label and the rows built so far are returned.
    ''' </summary>
    Friend Function DXADVGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, _
                                 ByRef sBatchApplication As String, _
                                  ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, _
                                  ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, _
                                  ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, _
                                  ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, _
                                  ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, _
                                  ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
10:     Dim sBuild As New StringBuilder
20:     sBuild.Append("DllDXADVFileAccess.DXADVGetBatchInfo").AppendLine()
30:     sBuild.Append(sFileName).AppendLine()
40:     Dim ldata As cls_ListBatchData
50:     Dim llistdata As New List(Of cls_ListBatchData)
60:     Dim lCMMTTime As Date
70:     Dim lhandler As Integer

        'Serial-No 20Bytes
        'Starting data no Int64
        'starting date 4
        'starting date msec 4
        'ending datano Int64
        'ending date 4
        'ending date msec 4
        'file type 4
        'time change count 4
        'start factor 4
        'end factor 4
        'GUID 16 bytes blob
        'File No 4

        Try
80:         Dim StringLaenge As Integer
90:         Dim lLotNo As Integer
100:        lhandler = CInt(lhandle)

            'Testen ob Handle übergeben wurde oder die Datei geöffnet werden muß
110:        If lhandle = 0 Then
                'Datei geöffnet
                DllDXADVOpenReadFile(sFileName, lhandler)
            End If

            'Connection Info
120:        DllDXADVGetCnctInfo(lhandler _
                                    , serialNo.Value _
                                    , startDataNo _
                                    , endDataNo _
                                    , startTime _
                                    , startmsec _
                                    , endTime _
                                    , endmsec _
                                    , fileType _
                                    , timeChangeCnt _
                                    , startFactor _
                                    , endFactor _
                                    , GUID(0) _
                                    , FileNo)

            'Batch Info
130:        DllDXADVGetBatchInfo(lhandler _
                                     , startAction _
                                     , stopAction _
                                     , startUser.Value _
                                     , stopUser.Value _
                                     , batchValidFlag)

140:        sBatchStartUser = fkt_StrFilter(startUser.Value, sTextChars, True)

150:        Select Case startAction
                ' Action codes 1 to 5 map to fixed labels; any other code keeps its number, so 7
                ' becomes "[UNKNOWN-7]".
                Case 1
                    sBatchstartAction = "[KEY]"
160:
                Case 2
                    sBatchstartAction = "[REMOTE]"
170:
                Case 3
                    sBatchstartAction = "[COMMUNICATION]"
180:
                Case 4
                    sBatchstartAction = "[EVENT]"
190:
                Case 5
                    sBatchstartAction = "[SYSTEM IN]"
200:
                Case Else
                    sBatchstartAction = "[UNKNOWN-" & startAction & "]"
210:
            End Select

220:        sBatchStopUser = fkt_StrFilter(stopUser.Value, sTextChars, True)

230:        Select Case stopAction
                ' Same mapping as the start action, so both ends of a batch show alike and unknown
                ' codes stay visible.
                Case 1
                    sBatchstopAction = "[KEY]"
240:
                Case 2
                    sBatchstopAction = "[REMOTE]"
250:
                Case 3
                    sBatchstopAction = "[COMMUNICATION]"
260:
                Case 4
                    sBatchstopAction = "[EVENT]"
270:
                Case 5
                    sBatchstopAction = "[SYSTEM IN]"
280:
                Case Else
                    sBatchstopAction = "[UNKNOWN-" & stopAction & "]"
290:
            End Select

            'Batch Valid Flag
300:        lBatchFlag = batchValidFlag
310:        If batchValidFlag Then

                'Batch Names
320:            DllDXADVGetBatchNames(lhandler _
                                          , batchName.Value _
                                          , lLotNo _
                                          , StringLaenge)

330:            sBatchName = fkt_StrFilter(batchName.Value, sTextChars, True)
340:            lBatchNo = lLotNo

                'Batch comments
350:            comment = New VB6.FixedLengthString(50)
360:            userName = New VB6.FixedLengthString(20)

370:            Dim lcommentNumber As Integer
380:            For lcommentNumber = 0 To 2
390:                ldata = New cls_ListBatchData
400:                comment.Value = ""
410:                userName.Value = ""
420:                DllDXADVGetBatchComment(lhandler _
                                            , lcommentNumber _
                                            , CmtTime _
                                            , Cmtmsec _
                                            , userName.Value _
                                            , comment.Value)

430:                ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, lCMMTTime, 0, timeChangeCnt _
                                                       , ldata.sBatchCommentDate, "", ldata.sBatchCommentTime, "", "", 0)

440:                ldata.lBatchLotNo = lBatchNo
450:                ldata.lBatchLotNoDigit = StringLaenge
460:                ldata.sBatchName = sBatchName

470:                ldata.lBatchCommentNo = lcommentNumber + 1
480:                ldata.sbatchCoomentUser = fkt_StrFilter(userName.Value, sTextChars, True)
490:                ldata.lBatchCommentTimeInSec = CmtTime
500:                ldata.lBatchCommentTimeInMSec = Cmtmsec
510:                ldata.sBatchComment = fkt_StrFilter(comment.Value, sTextChars, True)

520:                ldata.lBatchTextNo = 0
530:                ldata.sbatchText = ""
540:                ldata.sBatchTextTitel = ""

550:                llistdata.Add(ldata)

560:                Select Case lcommentNumber
                        ' Comment index 0 to 2 fills outputs 1 to 3. The time string comes from
                        ' lCMMTTime.ToString, so its format follows the current culture.
                        Case 0
570:                        sBatchComment1 = fkt_StrFilter(comment.Value, sTextChars, True)
580:                        sBatchCMMTusername1 = fkt_StrFilter(userName.Value, sTextChars, True)
590:                        sBatchCMMTTime1 = lCMMTTime.ToString
600:
                        Case 1
610:                        sBatchComment2 = fkt_StrFilter(comment.Value, sTextChars, True)
620:                        sBatchCMMTusername2 = fkt_StrFilter(userName.Value, sTextChars, True)
630:                        sBatchCMMTTime2 = lCMMTTime.ToString
640:
                        Case 2
650:                        sBatchComment3 = fkt_StrFilter(comment.Value, sTextChars, True)
660:                        sBatchCMMTusername3 = fkt_StrFilter(userName.Value, sTextChars, True)
670:                        sBatchCMMTTime3 = lCMMTTime.ToString
680:
                    End Select
690:
                Next

                'Batch descriptions
700:            Dim si As Integer
710:            si = DllDXADVGetBatchDescriptionNum(lhandler)

720:            For i = 0 To si - 1
730:                ldata = New cls_ListBatchData
740:                DllDXADVGetBatchDescription(lhandler _
                                                    , i _
                                                    , title.Value _
                                                    , text.Value)

750:                ldata.lBatchLotNo = lBatchNo
760:                ldata.lBatchLotNoDigit = StringLaenge
770:                ldata.sBatchName = sBatchName
780:                ldata.lBatchCommentNo = 0
790:                ldata.sbatchCoomentUser = ""
800:                ldata.sBatchCommentDate = ""
810:                ldata.sBatchCommentTime = ""
820:                ldata.lBatchCommentTimeInSec = 0
830:                ldata.lBatchCommentTimeInMSec = 0
840:                ldata.sBatchComment = ""
850:                ldata.lBatchTextNo = i + 1
860:                ldata.sbatchText = fkt_StrFilter(text.Value, sTextChars, True)
870:                ldata.sBatchTextTitel = fkt_StrFilter(title.Value, sTextChars, True)
880:                llistdata.Add(ldata)

890:                Select Case i
                        ' Only the first eight descriptions reach sBatchText1 to sBatchText8; any
                        ' further ones appear only in the returned list. The title of the first
                        ' description doubles as sBatchApplication; other titles appear only in
                        ' the list.
                        Case 0
                            sBatchText1 = fkt_StrFilter(text.Value, sTextChars, True)
900:                        sBatchApplication = fkt_StrFilter(title.Value, sTextChars, True)
910:
                        Case 1
                            sBatchText2 = fkt_StrFilter(text.Value, sTextChars, True)
920:
                        Case 2
                            sBatchText3 = fkt_StrFilter(text.Value, sTextChars, True)
930:
                        Case 3
                            sBatchText4 = fkt_StrFilter(text.Value, sTextChars, True)
940:
                        Case 4
                            sBatchText5 = fkt_StrFilter(text.Value, sTextChars, True)
950:
                        Case 5
                            sBatchText6 = fkt_StrFilter(text.Value, sTextChars, True)
960:
                        Case 6
                            sBatchText7 = fkt_StrFilter(text.Value, sTextChars, True)
970:
                        Case 7
                            sBatchText8 = fkt_StrFilter(text.Value, sTextChars, True)
980:
                    End Select
990:
                Next
1000:
            End If
            'status message
1020:

        Catch ex As Exception
1030:       sBuild.Append("Error line: " & Err.Erl).AppendLine()
1040:       sBuild.Append(ex.ToString).AppendLine()
1050:       clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1060:
        End Try

        'Testen ob Handle übergeben wurde oder die Datei wieder geschlossen werden muß
1010:   If lhandle = 0 Then
            'Datei geschlossen
            DllDXADVCloseFile(lhandler)
        End If
1070:   Return llistdata

    End Function

    ''' <summary>
    ''' The channel number is the value Val reads from the name after filtering it to digits; if the
    ''' filter leaves "012", the number is 12. CShort throws above 32767. The error is logged, and
    ''' the outputs after the channel name keep the caller's values.
    ''' </summary>
    Friend Sub DXADVGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0)
10:     Dim sError As New StringBuilder
20:     sError.Append("DllDXADVFileAccess.DXADVGetChDataInfo").AppendLine()
30:     sError.Append(sFileName).AppendLine()
40:     Dim lhandler As Integer

        ' A failure is logged with its line label; outputs not yet assigned when it happens keep
        ' the values the caller passed in.
        Try
            '-----------------------------------------------------------------------------------------------------------
            ' Channel info
            '-----------------------------------------------------------------------------------------------------------
50:
60:         lhandler = CInt(lhandle)

            'Testen ob Handle übergeben wurde oder die Datei geöffnet werden muß
70:         If lhandle = 0 Then
                'Datei geöffnet
                DllDXADVOpenReadFile(sFileName, lhandler)
            End If

            'Clear tag name
80:         tag.Value = ""
90:         Unit.Value = ""

100:        DllDXADVGetChannelInfo(lhandler _
                          , chIndex _
                          , chType _
                          , dataType _
                          , chname.Value _
                          , tag.Value _
                          , Unit.Value _
                          , decPnt _
                          , min _
                          , max _
                          , Color _
                          , yAxis _
                          , linScl _
                          , logMin _
                          , logMax)

110:        lChannelType = chType
120:        sChannelName = fkt_StrFilter(chname.Value, sTextChars, True)
130:        iChannelNo = CShort(Val(fkt_StrFilter(sChannelName, "0123456789", True)))
140:        sChannelTag = fkt_StrFilter(tag.Value, sTextChars, True)
150:        sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)

160:        lChannelDecPoint = decPnt

170:        dChannelMin = min
180:        dChannelMax = max
190:        lChannelColor = Color
200:        lChannelyAxis = yAxis
210:        lChannellinScl = linScl
220:        lChannellogMin = logMin
230:        lChannellogMax = logMax
240:        lChannelDataType = dataType
            'status message
260:

        Catch ex As Exception
270:        sError.Append("Error line: " & Err.Erl).AppendLine()
280:        sError.Append(ex.ToString).AppendLine()
290:        clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
300:
        End Try

        'Testen ob Handle übergeben wurde oder die Datei wieder geschlossen werden muß
250:    If lhandle = 0 Then
            'Datei geschlossen
            DllDXADVCloseFile(lhandler)
        End If

    End Sub

    ''' <summary>
    ''' Returns one entry per channel, with indexes 0 to measured plus math plus external minus one.
    ''' For example, 8 measured, 2 math and 0 external channels read indexes 0 to 9, and all zero
    ''' counts return an empty list. With lhandle 0 the file is opened here. The close sits after
    ''' the Try, so it still runs when a channel read throws, and the list then holds the channels
    ''' read so far.
    ''' </summary>
    Friend Function DXADVGetChDataInfoEx(ByVal lhandle As Int32, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
10:     Dim sError As New StringBuilder
20:     sError.Append("DLLGXFileAccessFkt.DXADVGetChDataInfoEx").AppendLine()
30:     sError.Append(sFileName).AppendLine()
40:     Dim lchannelInfo As cls_ListChannelInfo
50:     Dim llistchData As New List(Of cls_ListChannelInfo)
60:     Dim lhandlerDataFile As Int32

        ' A blank tag falls back to the channel name, and the tag comment falls back to that tag,
        ' so both are filled for every channel that has a name.
        Try
            'List is filled with the channel informations
70:
80:         Dim lTotalNumChannels As Int32
90:         Dim lChIndex As Int32

            '-----------------------------------------------------------------------------------------------------------
            ' Channel info Datafile
            '-----------------------------------------------------------------------------------------------------------
100:        lhandlerDataFile = lhandle

            'Testen ob Handle übergeben wurde oder die Datei geöffnet werden muß
110:        If lhandle = 0 Then
                'Datei geöffnet
                DllDXADVOpenReadFile(sFileName, lhandlerDataFile)
            End If

120:        DllDXADVGetChannelNumInfo(lhandlerDataFile, totalNum, measChNum, mathChNum, extChNum)

            'Channel Info for each channel
130:
140:        lTotalNumChannels = measChNum + mathChNum + extChNum
150:        For i = 0 To lTotalNumChannels - 1

160:            lchannelInfo = New cls_ListChannelInfo
170:            lChIndex = i

                'Clear tag name
180:            tag.Value = ""
190:            Unit.Value = ""
200:            DllDXADVGetChannelInfo(lhandlerDataFile _
                                           , lChIndex _
                                           , chType _
                                           , dataType _
                                           , chname.Value _
                                           , tag.Value _
                                           , Unit.Value _
                                           , decPnt _
                                           , min _
                                           , max _
                                           , Color _
                                           , yAxis _
                                           , linScl _
                                           , logMin _
                                           , logMax)

210:            lchannelInfo.iChannelType = chType
220:            lchannelInfo.iChannelDataType = dataType
230:            lchannelInfo.iChannelDecPoint = decPnt
240:            lchannelInfo.dChannelMin = min
250:            lchannelInfo.dChannelMax = max
260:            lchannelInfo.iChannelColor = Color

270:            lchannelInfo.sChannelName = fkt_StrFilter(chname.Value, sTextChars, True)
280:            lchannelInfo.iChannelNo = CInt(Val(fkt_StrFilter(lchannelInfo.sChannelName, "0123456789", True)))
290:            lchannelInfo.sChannelTag = fkt_StrFilter(tag.Value, sTextChars, True)
300:            If lchannelInfo.sChannelTag.Trim.Length = 0 Then lchannelInfo.sChannelTag = lchannelInfo.sChannelName
310:            lchannelInfo.sChannelTagComment = fkt_StrFilter(tag.Value, sTextChars, True)
320:            If lchannelInfo.sChannelTagComment.Trim.Length = 0 Then lchannelInfo.sChannelTagComment = lchannelInfo.sChannelTag

330:            lchannelInfo.sChannelUnit = fkt_StrFilter(Unit.Value, sTextChars, True)

340:            lchannelInfo.iChannellogMin = logMin
350:            lchannelInfo.iChannellogMax = logMax
360:            lchannelInfo.iChannellinScl = linScl

370:            lchannelInfo.iChannelyAxis = yAxis

380:            llistchData.Add(lchannelInfo)
390:
            Next
            '------------------------------------------------------------------------------------------------------------------------------------------------
400:

        Catch ex As Exception
410:        sError.Append("Error line: " & Err.Erl).AppendLine()
420:        sError.Append(ex.ToString).AppendLine()
430:        clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
440:
        End Try

        'Testen ob Handle übergeben wurde oder die Datei wieder geschlossen werden muß
450:    If lhandle = 0 Then
            'Datei geschlossen
            DllDXADVCloseFile(lhandlerDataFile)
        End If

460:    Return llistchData
    End Function

End Module
