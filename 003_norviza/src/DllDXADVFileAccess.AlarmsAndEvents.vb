' Reads alarm and message records from a recorder data file through the DllDXADV routines and
' converts them into display records. Each public routine either uses an already open handle or,
' when given 0, opens the file by name and closes it again after its Try block. Each one calls
' DllDXADVGetCnctInfo before decoding records, because that call fills timeChangeCnt, which
' ConvertRecorderTimeInSecToDateTime needs. The module-level fields below are out-buffers shared
' by all three routines, so every call overwrites what the previous one left. Failures are logged
' together with the last numeric label reached, and the records built so far are kept.
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' Filled by DllDXADVGetSampleDataInfo; of these, only alarmEventNum is read in this file, as
    ''' the alarm loop count.
    ''' </summary>
    Private dataNum As Integer
    Private trig_msec As Integer
    Private trigIdx As Integer
    Private trigTime As Integer
    Private interval As Integer
    Private channelNum As Integer
    Private alarmEventNum As Integer
    Private alarmLevelNum As Integer

    ''' <summary>
    ''' messageNum comes from DllDXADVGetMessageNum, and the fields after it are out-parameters of
    ''' DllDXADVGetMessage, rewritten for each message read.
    ''' </summary>
    Private messageNum As Integer
    Private actTime As Integer
    Private msgTime As Integer
    Private msgNo As Integer
    Private msgStr As VB6.FixedLengthString
    Private dataIdx As Integer
    Private action As Integer
    Private writeGroup As DXADVInt64

    Private msgmsec As Integer
    Private actmsec As Integer



    ''' <summary>
    ''' Out-parameters of DllDXADVGetAlarmEventData, overwritten on each loop pass of
    ''' DXADVGetAlarmInfoEx.
    ''' </summary>
    Private alarmType As Integer
    Private alarmmsec As Integer
    Private scanDataNo As Integer
    Private alarmTime As Integer
    Private Level As Integer
    Private alarmaction As Integer

    ''' <summary>
    ''' Builds one cls_ListAlarmValues per alarm event by reading the event, then its channel's
    ''' info, and mapping the numeric codes to level numbers and text; the list is assigned before
    ''' the Try, so an error returns the records already added.
    ''' </summary>
    Friend Function DXADVGetAlarmInfoEx(ByVal lhandle As Int64, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
10:
        Dim sbLogMessage As New StringBuilder
        Dim ListAlarmValue As cls_ListAlarmValues

        Dim sAlarmType As String
        Dim sAlarmTypeShort As String
        Dim sAlarmAction As String

20:
        sbLogMessage.Append("DllDXADVFileAccess.DXADVGetAlarmInfoEx").AppendLine()
30:
        sbLogMessage.Append(sFileName).AppendLine()

40:

50:

        ' Return-Value for sigle file: 
        DXADVGetAlarmInfoEx = New List(Of cls_ListAlarmValues)

60:
        Dim i As Integer
        Dim Handle As Integer
        Dim dtDatetime As Date

        Try
70:

80:

90:

100:
110:

120:
            ' A nonzero lhandle is used as is and left open for the caller; 0 means open sFileName
            ' here and close it at the end.
            Handle = lhandle
130:
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, Handle)
            End If

140:
            DllDXADVGetCnctInfo(Handle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
150:
            DllDXADVGetSampleDataInfo(Handle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
160:
            ' The loop runs alarmEventNum times; 0 or a negative count yields an empty list.
            i = alarmEventNum
170:
            DXADVGetAlarmInfoEx.Clear()
180:
            For x As Integer = 0 To i - 1
190:
                ListAlarmValue = New cls_ListAlarmValues
200:
                DllDXADVGetAlarmEventData(Handle, x, chIndex, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)
210:
                ' Channel info is looked up per event through chIndex, which the alarm call just
                ' filled.
                DllDXADVGetChannelInfo(Handle, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
220:
                ListAlarmValue.sAlarmChannelName = DllDXFileAccess.fkt_StrFilter(chname.Value, sTextChars, True)
230:
                ' The channel number is the channel name filtered with the digit set and passed to
                ' Val, so a name like CH012 gives 12, and Val gives 0 when no leading digits
                ' remain.
                ListAlarmValue.lAlarmChannelNo = Val(DllDXFileAccess.fkt_StrFilter(ListAlarmValue.sAlarmChannelName, "0123456789", True))
                'muss umgewandelt werden
240:
                ' Level is matched as single bit values: 1, 2, 4 and 8 become levels 1 to 4, and
                ' 16 becomes 1234; a combined value such as 3 matches no case and becomes 0.
                Select Case Level
                    Case &H1
                        ListAlarmValue.lAlarmLevel = 1
250:
                    Case &H2
                        ListAlarmValue.lAlarmLevel = 2
260:
                    Case 4
                        ListAlarmValue.lAlarmLevel = 3
270:
                    Case 8
                        ListAlarmValue.lAlarmLevel = 4
280:
                    Case 16
                        ListAlarmValue.lAlarmLevel = 1234
290:
                    Case Else
                        ListAlarmValue.lAlarmLevel = 0
300:
                End Select
310:
                ListAlarmValue.lAlarmStartNo = scanDataNo
320:
330:
340:
                ' An alarm event carries a single time, so start and end fields are filled from
                ' the same alarmTime and alarmmsec; the literal "" arguments are throwaway targets
                ' for outputs not kept.
                ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, dtDatetime, _
                                                   0, timeChangeCnt, ListAlarmValue.sAlarmStartDate, ListAlarmValue.sAlarmStartTimeWithMsec, ListAlarmValue.sAlarmStartTime, "", "", ListAlarmValue.lAlarmStartTimeInSec)
350:
                ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, dtDatetime, _
                                                   0, timeChangeCnt, ListAlarmValue.sAlarmEndDate, ListAlarmValue.sAlarmEndTimeWithMsec, ListAlarmValue.sAlarmEndTime, "", "", ListAlarmValue.lAlarmEndTimeInSec)

360:
                ' Codes 0 to 8 give a long name and a short code; any other value leaves both
                ' empty.
                Select Case alarmType
                    Case 0 'OFF
                        sAlarmType = "OFF"
                        sAlarmTypeShort = "O"
370:
                    Case 1 'absolute value High
                        sAlarmType = "Absolute value High"
                        sAlarmTypeShort = "H"
380:
                    Case 2 'absolute value Low
                        sAlarmType = "Absolute value Low"
                        sAlarmTypeShort = "L"
390:
                    Case 3 'Diff High
                        sAlarmType = "Difference High"
                        sAlarmTypeShort = "dH"
400:
                    Case 4 'Diff Low
                        sAlarmType = "Difference Low"
                        sAlarmTypeShort = "dL"
410:
                    Case 5 'Rate of change High
                        sAlarmType = "Rate of change High"
                        sAlarmTypeShort = "rH"
420:
                    Case 6 'Rate of change Low
                        sAlarmType = "Rate of change Low"
                        sAlarmTypeShort = "rL"
430:
                    Case 7 'Delay High
                        sAlarmType = "Delay High"
                        sAlarmTypeShort = "tH"
440:
                    Case 8 'Delay Low
                        sAlarmType = "Delay Low"
                        sAlarmTypeShort = "tL"
450:
                    Case Else
                        sAlarmType = ""
                        sAlarmTypeShort = ""
460:
                End Select
470:
                ListAlarmValue.sAlarmType = sAlarmType
480:
                ListAlarmValue.sAlarmTypeShort = sAlarmTypeShort
490:

                ' Action codes 1, 2 and 3 map to ON, OFF and ACK; anything else, including 0, is
                ' UNKNOWN.
                Select Case alarmaction
                    Case 1
                        sAlarmAction = "ON"
500:
                    Case 2
                        sAlarmAction = "OFF"
510:
                    Case 3
                        sAlarmAction = "ACK"
520:
                    Case Else
                        sAlarmAction = "UNKNOWN"
530:
                End Select

540:
                ListAlarmValue.sAlarmAction = sAlarmAction
550:
                ' Str puts a leading space before non-negative numbers, so Right(Str(x), 1) is the
                ' last digit; indexes 0, 5, 10, 15 and so on get their text fields replaced by
                ' DEMO, while numeric fields such as level and scan number stay real.
                If bDemoVersion And (Right(Str(x), 1) = "0" Or Right(Str(x), 1) = "5") Then
560:
                    ListAlarmValue.sAlarmAction = "DEMO"
570:
                    ListAlarmValue.sAlarmChannelName = "DEMO"
580:
                    ListAlarmValue.sAlarmEndDate = "DEMO"
590:
                    ListAlarmValue.sAlarmEndTime = "DEMO"
600:
                    ListAlarmValue.sAlarmStartDate = "DEMO"
610:
                    ListAlarmValue.sAlarmStartTime = "DEMO"
620:
                    ListAlarmValue.sAlarmType = "DEMO"
630:
                    ListAlarmValue.sAlarmTypeShort = "DEMO"
640:
                End If

650:
                DXADVGetAlarmInfoEx.Add(ListAlarmValue)
660:
            Next

670:

680:
        Catch ex As Exception
690:
            ' Err.Erl reports the last numeric label passed before the exception, which places the
            ' failure within the routine.
            sbLogMessage.Append("Error line: " & Err.Erl).AppendLine()
700:
            sbLogMessage.Append(ex.ToString).AppendLine()
710:
            mod_globalvariable.clsLog.Eventlog(sbLogMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
720:
        End Try
        ' Closed after the Try, so a file opened here is also closed after a logged error.
        If lhandle = 0 Then
            DllDXADVCloseFile(Handle)
        End If
730:
    End Function

    ''' <summary>
    ''' Reads a single message, EventNo, and returns its fields through the ByRef parameters instead
    ''' of a list; after an error, parameters not yet assigned keep whatever the caller passed in.
    ''' </summary>
    Friend Sub DXADVGetEventInfo(ByVal lhandle As Int64, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, _
                                 ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)

10:
        Dim sbLogMessage As New StringBuilder

20:
        sbLogMessage.Append("DllDXADVFileAccess.DXADVGetEventInfo").AppendLine()
30:
        sbLogMessage.Append(sFileName).AppendLine()

40:

        Dim Handle As Integer

        Dim sEventTimeWithMsec As String
        Dim sEventDateTime As String
        Dim dtDatetime As Date

        Dim sEventActDateTime As String
        Dim sEventActTimeEasy As String

        Try
50:

60:


            ' Clearing the shared buffers first keeps text from an earlier message out of this
            ' result.
            msgStr.Value = ""
70:
            userName.Value = ""

80:
            Handle = lhandle
90:
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, Handle)
            End If

100:
            DllDXADVGetCnctInfo(Handle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
110:
            DllDXADVGetMessage(Handle, EventNo, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)

120:
            lEventScanNo = dataIdx
130:
            ' msgNo is stored 0-based and is reported 1-based, so msgNo 0 becomes message 1.
            lEventMessageNo = msgNo + 1
140:
            sEventStr = Trim(DllDXFileAccess.fkt_StrFilter(msgStr.Value, sTextChars, True))
150:
            sEventUser = Trim(DllDXFileAccess.fkt_StrFilter(userName.Value, sTextChars, True))
160:
            lEventUserInfo = action

170:
            ' Actions 0 and 1 both count as Key entry, and the raw value is also returned
            ' unchanged in lEventUserInfo.
            Select Case action
                Case 0
                    sEventDataType = "Key entry"
180:
                Case 1
                    sEventDataType = "Key entry"
190:
                Case 2
                    sEventDataType = "Remote entry"
200:
                Case 3
                    sEventDataType = "Communication entry"
210:
                Case 4
                    sEventDataType = "Event entry"
220:
                Case Else
                    sEventDataType = "unknown"
230:
            End Select

240:

250:
260:
            ' Converts the message time; the final "" and 0 arguments are throwaway targets for
            ' outputs not needed here.
            ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtDatetime, 0, timeChangeCnt, sEventDate, sEventTimeWithMsec, sEventTime, _
                                                              sEventDateTime, "", 0)

270:
280:
            ' The act time uses the same argument order as the message time, so sEventActTime
            ' receives the form passed where sEventTimeWithMsec sits above, and sEventActTimeEasy
            ' the plain one.
            ConvertRecorderTimeInSecToDateTime(actTime, actmsec, dtDatetime, 0, timeChangeCnt, sEventActDate, sEventActTime, sEventActTimeEasy, _
                                                              sEventActDateTime, "", 0)

290:

300:
        Catch ex As Exception
310:
            sbLogMessage.Append("Error line: " & Err.Erl).AppendLine()
320:
            sbLogMessage.Append(ex.ToString).AppendLine()
330:
            mod_globalvariable.clsLog.Eventlog(sbLogMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
340:
        End Try
        ' Closed after the Try, so a file opened here is also closed after a logged error.
        If lhandle = 0 Then
            DllDXADVCloseFile(Handle)
        End If
    End Sub

    ''' <summary>
    ''' List form of DXADVGetEventInfo covering every message in the file, with the same decoding
    ''' plus a combined seconds-and-milliseconds value and fixed group fields; unlike the alarm
    ''' routine, it takes lhandle as Integer.
    ''' </summary>
    Friend Function DXADVGetEventInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
10:
20:
        DXADVGetEventInfoEx = New List(Of cls_ListEvents)

        Dim EventListObject As cls_ListEvents

30:
        Dim sbLogMessage As New StringBuilder
40:
        sbLogMessage.Append("DllDXADVFileAccess.DXADVGetEventInfoEx").AppendLine()
50:
        sbLogMessage.Append(sFileName).AppendLine()

60:

        Dim i As Integer
        Dim Handle As Integer
        Dim dtDatetime As Date
70:

        Try
80:
            i = 0

90:
            msgStr.Value = ""
100:
            userName.Value = ""

110:
            Handle = lhandle
120:
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, Handle)
            End If

130:
            DllDXADVGetCnctInfo(Handle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
140:
            DllDXADVGetMessageNum(Handle, messageNum)
150:
            i = messageNum
160:
            DXADVGetEventInfoEx.Clear()
170:
            ' messageNum sets the loop count, so a file without messages returns an empty list.
            For x As Integer = 0 To i - 1
180:
                EventListObject = New cls_ListEvents
                ' The buffers are module-level and reused for every message, so they are cleared
                ' before each read.
                userName.Value = ""
                msgStr.Value = ""
190:
                DllDXADVGetMessage(Handle, x, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)
200:
                ' EventNo keeps the 0-based index, the same index DXADVGetEventInfo accepts to
                ' reread one message.
                EventListObject.EventNo = x
210:
                EventListObject.lEventScanNo = dataIdx
220:
                EventListObject.lEventMessageNo = msgNo + 1
230:
                EventListObject.sEventStr = Trim(DllDXFileAccess.fkt_StrFilter(msgStr.Value, sTextChars, True))
240:
                EventListObject.sEventUser = Trim(DllDXFileAccess.fkt_StrFilter(userName.Value, sTextChars, True))
250:
                EventListObject.lEventUserInfo = action

260:
                Select Case action
                    Case 0
                        EventListObject.sEventActDataType = "Key entry"
270:
                    Case 1
                        EventListObject.sEventActDataType = "Key entry"
280:
                    Case 2
                        EventListObject.sEventActDataType = "Remote entry"
290:
                    Case 3
                        EventListObject.sEventActDataType = "Communication entry"
300:
                    Case 4
                        EventListObject.sEventActDataType = "Event entry"
310:
                    Case Else
                        EventListObject.sEventActDataType = "unknown"
320:
                End Select
330:
340:
                ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtDatetime, 0, timeChangeCnt, EventListObject.sEventDate, EventListObject.sEventTimeWithMsec, _
                                                                  EventListObject.sEventTime, "", "", 0)

350:
                EventListObject.lTimeInSec = msgTime
360:
                ' Joins seconds with zero-padded milliseconds as text; for example, 1000 s and 7
                ' ms give "1000007", which equals 1000 × 1000 + 7.
                EventListObject.lTimeInMSec = msgTime.ToString & msgmsec.ToString("000")

370:
                ' Only the act date and act time are kept; the remaining outputs go to literal
                ' throwaway arguments.
                ConvertRecorderTimeInSecToDateTime(actTime, actmsec, dtDatetime, 0, timeChangeCnt, EventListObject.sEventActDate, EventListObject.sEventActTime, _
                                                                       "", "", "", 0)
380:
                ' Every event gets group 0 and group name ALL, since the messages read here carry
                ' no group split.
                EventListObject.lEventGroupID = 0
                'Für Kompatiblität
390:
                EventListObject.sEventGroupName = "ALL"
                'Für Kompatibilität


400:
                DXADVGetEventInfoEx.Add(EventListObject)
410:
            Next
420:
        Catch ex As Exception
430:
            sbLogMessage.Append("Error line: " & Err.Erl).AppendLine()
440:
            sbLogMessage.Append(ex.ToString).AppendLine()
450:
            mod_globalvariable.clsLog.Eventlog(sbLogMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
460:
        End Try
470:
        ' Runs after the Try, so a file opened here is closed even when a logged error cut the
        ' loop short.
        If lhandle = 0 Then
            DllDXADVCloseFile(Handle)
        End If
480:
    End Function

End Module
