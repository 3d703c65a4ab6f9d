' Reads alarm and message (event) records from a GX recorder file through the DLLGXFileAccess
' wrapper and turns them into list items or ByRef outputs with readable labels, dates and times.
' Each routine takes either an open handle or, when the handle is 0, opens the file by name itself
' and closes it again before returning, so a handle passed in by the caller is never closed here.
' All three read the common info first, because its dstFlag and gxTimeZone feed
' ConvertSmartDacRecorderTimeInSecToDateTime. The per-record calls write into shared
' DLLGXFileAccess fields, and each value is copied out before the next call. Errors are logged
' with Err.Erl, which reports the numeric line labels, and whatever was gathered before the
' failure is still returned. In GXGetAlarmInfoEx, bDemoVersion defaults to True, and when it is
' set the alarms whose index ends in 0 or 5 (0, 5, 10, ...) have their text fields replaced by
' "DEMO".
Imports System.Text

Partial Module DLLGXFileAccessFkt


  ''' <summary>Reads alarminfo from gx file</summary>
  ''' <param name="sFilename">gx filename</param>
  ''' <returns>Returns a list of cls_ListAlarmValues</returns>
  Friend Function GXGetAlarmInfoEx(ByVal lhandle As Int32, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
    ' One item is built per alarm index and added to liAlarmItemList. The list is created before
    ' the inner Try, so a failure partway through still returns the items added up to that point.
    Dim objListAlarmValues As cls_ListAlarmValues
    ' Set from the alarm count call. A count of 0 skips the loop and returns an empty list.
    Dim lAlarmNum As Int32
    Dim liAlarmItemList As List(Of cls_ListAlarmValues)
    Dim i As Int32
    Dim dtAlarmTime As DateTime

    ' strAction and strActionShort first hold the alarm-type labels, which are copied into the
    ' item. strAction is then reused for the status label.
    Dim strActionShort As String
    Dim strAction As String

    ' This is the working handle: the caller's lhandle, or the handle that DllGXFAOpenFile writes
    ' back when lhandle is 0.
    Dim lhandle1 As Int32

10: Dim FileOutput As New StringBuilder

    ' The outer Try has an empty Finally, and error handling sits in the inner Try. So after a
    ' logged exception, the close-and-return steps below still run.
    Try
20:   FileOutput.Append("DLLGXFileAccessFkt.GXGetAlarmInfoEx").AppendLine()
30:   FileOutput.Append(sFileName).AppendLine()
50:
60:   liAlarmItemList = New List(Of cls_ListAlarmValues)
70:
80:
90:
100:
110:
40:   Try
120:    lhandle1 = lhandle

130:    If lhandle = 0 Then
          ' The file is opened here only when no handle was passed in. The close at the end uses
          ' the same lhandle = 0 test, so each open here is paired with a close.
          dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhandle1)
        End If
        ' From the common info, this function uses only dstFlag and gxTimeZone, which the time
        ' conversion needs for every alarm. Each call overwrites dy_iErrStatus, so it holds only
        ' the status of the latest call.
        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lhandle1, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)

140:    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetAlarmNum(lhandle1, DLLGXFileAccess.alarmNum)
150:    lAlarmNum = DLLGXFileAccess.alarmNum

160:    liAlarmItemList.Clear()

        ' The count is logged before the loop, so it reaches the event log even if a later step
        ' fails.
        FileOutput.Append("alarmNum: " + DLLGXFileAccess.alarmNum.ToString).AppendLine()
170:    For i = 0 To lAlarmNum - 1
180:      objListAlarmValues = New cls_ListAlarmValues

190:      dy_iErrStatus = DLLGXFileAccess.DllGXFAGetAlarmInfo(lhandle1, i, DLLGXFileAccess.alarmSerial, DLLGXFileAccess.alarmChIdx, DLLGXFileAccess.alarmStatus, DLLGXFileAccess.level, DLLGXFileAccess.alarmType, DLLGXFileAccess.dataIndex, DLLGXFileAccess.alarmTimeSec, DLLGXFileAccess.alarmTimeMsec, DLLGXFileAccess.mltBit)
200:      objListAlarmValues.lAlarmSerial = DLLGXFileAccess.alarmSerial
210:      dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(lhandle1, DLLGXFileAccess.alarmChIdx, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

220:      objListAlarmValues.sAlarmChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sTextChars, True)

          ' At this point dy_iErrStatus holds the status of DllGXFAGetChannelInfo for this alarm's
          ' channel index, not of the alarm read.
          FileOutput.Append("i: " + i.ToString + " dy_iErrStatus: " + dy_iErrStatus.ToString).AppendLine()
230:
          ' CInt needs a numeric string here. If the filtered name cannot be converted, the
          ' exception ends the loop in the Catch below, and the list keeps only the alarms added
          ' before it.
          objListAlarmValues.lAlarmChannelNo = CInt(DllDXFileAccess.fkt_StrFilter(objListAlarmValues.sAlarmChannelName, "0123456789", True))

240:      Select Case DLLGXFileAccess.level
            ' The level arrives as a bit value: 1, 2, 4 and 8 become levels 1 to 4, and 16 becomes
            ' 1234. Any other value, including a combination such as 3 (bits 1 and 2), becomes 0.
            Case 1
              objListAlarmValues.lAlarmLevel = 1
250:
            Case 2
              objListAlarmValues.lAlarmLevel = 2
260:
            Case 4
              objListAlarmValues.lAlarmLevel = 3
270:
            Case 8
              objListAlarmValues.lAlarmLevel = 4
280:
            Case 16
              objListAlarmValues.lAlarmLevel = 1234
290:
            Case Else
              objListAlarmValues.lAlarmLevel = 0
300:
          End Select

310:      objListAlarmValues.lAlarmStartNo = DLLGXFileAccess.dataIndex
320:      objListAlarmValues.lAlarmStartTimeInSec = CLng(DLLGXFileAccess.alarmTimeSec.low.ToString & DLLGXFileAccess.alarmTimeMsec.ToString("000")) 'Sekunde msec
330:      ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.alarmTimeSec.low, DLLGXFileAccess.alarmTimeMsec, dtAlarmTime, DLLGXFileAccess.dstFlag, _
              DLLGXFileAccess.gxTimeZone, objListAlarmValues.sAlarmStartDate, objListAlarmValues.sAlarmStartTimeWithMsec, objListAlarmValues.sAlarmStartTime, "", "", 0)
380:      objListAlarmValues.lAlarmEndTimeInSec = objListAlarmValues.lAlarmStartTimeInSec
390:      objListAlarmValues.sAlarmEndTime = objListAlarmValues.sAlarmStartTime
400:      objListAlarmValues.sAlarmEndDate = objListAlarmValues.sAlarmStartDate
410:      Select Case DLLGXFileAccess.alarmType
            ' Type codes 0 to 8 each map to a long label and a short label; for example, code 5
            ' gives "Delay High" and "tH". Codes outside 0 to 8 leave both labels as empty
            ' strings.
            Case 0
              strAction = "OFF"
              strActionShort = "OFF"
420:
            Case 1 '(High Limit)
              strAction = "High"
              strActionShort = "H"
430:
            Case 2 '(Low Limit)
              strAction = "Low"
              strActionShort = "L"
440:
            Case 3 '(Rate of change High Limit)
              strAction = "Rate of change High"
              strActionShort = "rH"
450:
            Case 4 '(Rate of change Low Limit)
              strAction = "Rate of change Low"
              strActionShort = "rL"
460:
            Case 5 '(Delay High Limit)
              strAction = "Delay High"
              strActionShort = "tH"
470:
            Case 6 '(Delay Low Limit)
              strAction = "Delay Low"
              strActionShort = "tL"
480:
            Case 7 '(Difference High Limit)
              strAction = "Difference High"
              strActionShort = "dH"
490:
            Case 8 '(Difference Low Limit)
              strAction = "Difference Low"
              strActionShort = "dL"
500:
            Case Else
              strAction = ""
              strActionShort = ""
510:
          End Select
520:      objListAlarmValues.sAlarmType = strAction
530:      objListAlarmValues.sAlarmTypeShort = strActionShort

540:      Select Case DLLGXFileAccess.alarmStatus
            ' The status is compared with the DLLGXFA_ALMSTS constants. Ack keeps its own "ACK"
            ' label apart from "OFF", and any other status becomes "UNKNOWN".
            Case DLLGXFileAccess.DLLGXFA_ALMSTS_On
              strAction = "ON"
550:
            Case DLLGXFileAccess.DLLGXFA_ALMSTS_Off
              strAction = "OFF"  'ggfls. Ack gleich mit OFF zusammenlegen 
560:
            Case DLLGXFileAccess.DLLGXFA_ALMSTS_Ack
              strAction = "ACK"
570:
            Case Else
              strAction = "UNKNOWN"
580:
          End Select

590:      objListAlarmValues.sAlarmAction = strAction
          'DEMO
600:      If bDemoVersion = True And (Right$(Str(i), 1) = "0" Or Right$(Str(i), 1) = "5") Then
610:        objListAlarmValues.sAlarmAction = "DEMO"
620:        objListAlarmValues.sAlarmChannelName = "DEMO"
630:        objListAlarmValues.sAlarmEndDate = "DEMO"
640:        objListAlarmValues.sAlarmEndTime = "DEMO"
650:        objListAlarmValues.sAlarmStartDate = "DEMO"
660:        objListAlarmValues.sAlarmStartTime = "DEMO"
670:        objListAlarmValues.sAlarmType = "DEMO"
680:        objListAlarmValues.sAlarmTypeShort = "DEMO"
690:
          End If

700:      liAlarmItemList.Add(objListAlarmValues)

710:
        Next
740:
      Catch ex As Exception
750:    FileOutput.Append("Error line: " & Err.Erl()).AppendLine()
760:    FileOutput.Append(ex.ToString).AppendLine()
770:    clsLog.Eventlog(FileOutput, cls_LogEvents.EventPriority.Events0Main, System.Diagnostics.EventLogEntryType.Error, True)
780:
      End Try

720:  If lhandle = 0 Then
        ' Only a handle opened by this function is closed; a handle passed in stays open for the
        ' caller's later reads.
        DLLGXFileAccess.DllGXFACloseFile(lhandle1)
      End If

730:  Return liAlarmItemList
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Reads events from gx file
  ''' </summary>
  ''' <param name="lhandle">handle filehandle to gxfile, if 0 use gxfilename</param>
  ''' <param name="sFileName">GX filename</param>
  ''' <param name="EventNo">number of event</param>
  ''' <param name="lEventScanNo">out</param>
  ''' <param name="sEventDate">out date</param>
  ''' <param name="sEventTime">out time withmsec</param>
  ''' <param name="lEventMessageNo">out no. of message</param>
  ''' <param name="lEventUserInfo">out User info</param>
  ''' <param name="sEventStr">out message</param>
  ''' <param name="sEventUser">out user name</param>
  ''' <param name="sEventActDate">out act date</param>
  ''' <param name="sEventActTime">out act time withmsec</param>
  Friend Sub GXGetEventInfo(ByVal lhandle As Int32, ByVal sFileName As String, ByVal EventNo As Int32, ByRef lEventScanNo As Int32, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Int32, _
      ByRef lEventUserInfo As Int32, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String, Optional ByRef lEventMsgSerial As Int32 = 0)
    ' Either the caller's handle or the one opened below; only the one opened here is closed at
    ' the end.
    Dim lhandle1 As Int32 'Filehandle

10: Dim FileOutput As New StringBuilder

    ' Errors are caught and logged by the inner Try. The ByRef outputs then keep whatever values
    ' were assigned before the failure.
    Try
20:   FileOutput.Append("DLLGXFileAccessFkt.GXGetEventInfo").AppendLine()
30:   FileOutput.Append(sFileName).AppendLine()
40:
50:   Try
60:     lhandle1 = lhandle

70:     If lhandle = 0 Then
          ' The file is opened by name only when lhandle is 0.
          dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhandle1)
        End If

        '3.2.9	Ermittlung der Message-Einzelinfos (für jede Message) 
80:
        ' EventNo is passed straight through as the message index. msgNo is raised by one for
        ' lEventMessageNo, so msgNo 0 gives 1. The common info gives dstFlag and gxTimeZone for
        ' the times below.
        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lhandle1, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)
        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetMessageInfo(lhandle1, EventNo, DLLGXFileAccess.msgNo, DLLGXFileAccess.msgSerial, DLLGXFileAccess.dataIndex, DLLGXFileAccess.action, _
                  DLLGXFileAccess.msgGroupID, DLLGXFileAccess.actTimeSec, DLLGXFileAccess.actTimeMsec, DLLGXFileAccess.dataTimeSec, DLLGXFileAccess.dataTimeMsec, _
                  DLLGXFileAccess.messageUser, DLLGXFileAccess.message, 0)
90:     lEventMsgSerial = DLLGXFileAccess.msgSerial
100:    lEventScanNo = DLLGXFileAccess.dataIndex
110:    lEventMessageNo = DLLGXFileAccess.msgNo + 1
120:    sEventStr = Trim$(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.message, sTextChars, True))
130:    sEventUser = Trim$(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.messageUser, sTextChars, True))
140:    lEventUserInfo = DLLGXFileAccess.action
150:    Select Case DLLGXFileAccess.action
          ' The same labels as GXGetEventInfoEx gives for the action codes.
          Case 1
            sEventDataType = "invalid"
160:
          Case 2
            sEventDataType = "Key entry"
170:
          Case 3
            sEventDataType = "Remote entry"
180:
          Case 4
            sEventDataType = "Communication entry"
190:
          Case 5
            sEventDataType = "Event entry"
200:
          Case 6
            sEventDataType = "System entry"
          Case 7
            sEventDataType = "Serial entry"
          Case 8
            sEventDataType = "Key  when  the  user  is  valid"
          Case Else
            sEventDataType = "unknown"
210:
        End Select
220:    ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.dataTimeSec.low, DLLGXFileAccess.dataTimeMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sEventDate, sEventTime)

240:    ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.actTimeSec.low, DLLGXFileAccess.actTimeMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sEventActDate, sEventActTime)

260:
      Catch ex As Exception
270:    FileOutput.Append("Error line: " & Err.Erl()).AppendLine()
280:    FileOutput.Append(ex.ToString).AppendLine()
290:    clsLog.Eventlog(FileOutput, cls_LogEvents.EventPriority.Events0Main, System.Diagnostics.EventLogEntryType.Error, True)
300:
      End Try
310:  If lhandle = 0 Then
        ' Closed only when it was opened above. Both time conversions have already run, so nothing
        ' after this needs the handle.
        DLLGXFileAccess.DllGXFACloseFile(lhandle1)
      End If

    Finally
    End Try
  End Sub

  ''' <summary>Read events from gx file and return list</summary>
  ''' <param name="sFileName">gx filename</param>
  ''' <returns>Returns a list of cls_ListValues</returns>
  Friend Function GXGetEventInfoEx(ByVal lhandle As Int32, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
    ' One cls_ListEvents is built per message index, and EventNo is set to that index. Because
    ' GXGetEventInfo passes EventNo straight through as the message index, an item's EventNo reads
    ' the same message back.
    Dim objListEvents As cls_ListEvents
    ' Message count for the loop. With 0 the loop is skipped and an empty list is returned, though
    ' the group list has still been read.
    Dim lMessageNum As Int32
    Dim liEventItemList As List(Of cls_ListEvents)
    Dim lhandle1 As Int32 'Filehandle

    Dim i As Int32

10: Dim FileOutput As New StringBuilder

    ' Same structure as the other readers: errors are logged in the inner Try, and the list
    ' gathered so far is still returned.
    Try
20:   liEventItemList = New List(Of cls_ListEvents)
30:   FileOutput.Append("DLLGXFileAccessFkt.GXGetEventInfoEx" + vbNewLine)
40:   FileOutput.Append(sFileName + vbNewLine)
50:
      '3.2.7	Ermittlung der Message-Anzahl 
60:   Try
        lMessageNum = 0
70:     lhandle1 = lhandle

80:     If lhandle = 0 Then
          ' The file is opened by name only when lhandle is 0. The group lookup below receives
          ' lhandle itself rather than lhandle1, so when lhandle is 0, GXGetGroupInfoEx is given 0
          ' and the filename, not the handle opened here.
          dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhandle1)
        End If

90:     dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lhandle1, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)

        '3.2.8	Ermittlung der Message-Sekundeninformation (optional für BOOL / GROUP) 
        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetMessageNum(lhandle1, DLLGXFileAccess.messageNum)
110:    lMessageNum = DLLGXFileAccess.messageNum
        'Messagegruppen ermitteln
120:    Dim liGroupItems As New List(Of cls_ListGroups)
130:    liGroupItems = GXGetGroupInfoEx(lhandle, sFileName, bDemoVersion)
140:
150:    liEventItemList.Clear()
160:    For i = 0 To lMessageNum - 1
170:      objListEvents = New cls_ListEvents
          ' The shared message buffers are emptied before each read. If a call leaves them unset,
          ' the text and user of the previous message then do not carry over into this item.
          DLLGXFileAccess.message = ""
          DLLGXFileAccess.messageUser = ""
180:      dy_iErrStatus = DLLGXFileAccess.DllGXFAGetMessageInfo(lhandle1, i, DLLGXFileAccess.msgNo, DLLGXFileAccess.msgSerial, DLLGXFileAccess.dataIndex, DLLGXFileAccess.action, _
                 DLLGXFileAccess.msgGroupID, DLLGXFileAccess.actTimeSec, DLLGXFileAccess.actTimeMsec, DLLGXFileAccess.dataTimeSec, DLLGXFileAccess.dataTimeMsec, DLLGXFileAccess.messageUser, DLLGXFileAccess.message)
190:      objListEvents.EventNo = i
200:      objListEvents.lEventMsgSerial = DLLGXFileAccess.msgSerial
210:      objListEvents.lEventScanNo = DLLGXFileAccess.dataIndex
220:      objListEvents.lEventMessageNo = DLLGXFileAccess.msgNo + 1
230:      objListEvents.sEventStr = Trim$(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.message))
240:      objListEvents.sEventUser = Trim$(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.messageUser))
250:      objListEvents.lEventUserInfo = DLLGXFileAccess.action
260:      Select Case DLLGXFileAccess.action
            ' Action code 0 and any code outside 1 to 8 both give "unknown". Here the label goes
            ' to sEventActDataType, whereas GXGetEventInfo writes its label to sEventDataType.
            Case 0
              objListEvents.sEventActDataType = "unknown"
270:
            Case 1
              objListEvents.sEventActDataType = "invalid"
280:
            Case 2
              objListEvents.sEventActDataType = "Key entry"
290:
            Case 3
              objListEvents.sEventActDataType = "Remote entry"
300:
            Case 4
              objListEvents.sEventActDataType = "Communication entry"
310:
            Case 5
              objListEvents.sEventActDataType = "Event entry"
320:
            Case 6
              objListEvents.sEventActDataType = "System entry"
330:
            Case 7
              objListEvents.sEventActDataType = "Serial entry"
340:
            Case 8
              objListEvents.sEventActDataType = "Key  when  the  user  is  valid"
350:
            Case Else
              objListEvents.sEventActDataType = "unknown"
360:
          End Select
410:      objListEvents.lEventGroupID = DLLGXFileAccess.msgGroupID.low

          ' The group is matched by comparing the low part of msgGroupID with lGroupNo. Find
          ' returns the first matching group, or Nothing when no group has that number, and in
          ' that case the name becomes "ALL".
          Dim objGrpItem As cls_ListGroups
          objGrpItem = liGroupItems.Find(Function(x) x.lGroupNo = objListEvents.lEventGroupID)
420:      If IsNothing(objGrpItem) Then
440:        objListEvents.sEventGroupName = "ALL"
450:
          Else
460:        objListEvents.sEventGroupName = objGrpItem.sGroupName
470:
          End If
480:

500:      ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.dataTimeSec.low, DLLGXFileAccess.dataTimeMsec, Nothing, DLLGXFileAccess.dstFlag, _
                 DLLGXFileAccess.gxTimeZone, objListEvents.sEventDate, objListEvents.sEventTimeWithMsec, objListEvents.sEventTime, , , objListEvents.lTimeInMSec)

510:      ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.actTimeSec.low, DLLGXFileAccess.actTimeMsec, Nothing, DLLGXFileAccess.dstFlag, _
                 DLLGXFileAccess.gxTimeZone, objListEvents.sEventActDate, objListEvents.sEventActTimeWithMsec, objListEvents.sEventActTime, , , objListEvents.lActTimeInMSec)

520:      liEventItemList.Add(objListEvents)
530:
        Next
540:
      Catch ex As Exception
550:    FileOutput.Append("Error line: " & Err.Erl()).AppendLine()
560:    FileOutput.Append(ex.ToString).AppendLine()
570:    clsLog.Eventlog(FileOutput, cls_LogEvents.EventPriority.Events0Main, System.Diagnostics.EventLogEntryType.Error)
580:
      End Try
590:  If lhandle = 0 Then
        ' A handle supplied by the caller is left open; only the handle opened at the start is
        ' closed.
        DLLGXFileAccess.DllGXFACloseFile(lhandle1)
      End If

600:  Return liEventItemList
    Finally
    End Try
  End Function

End Module
