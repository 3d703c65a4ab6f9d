' Reads a recorder data file through the DLLGXFileAccess routines and returns a flat list of
' cls_ListMeasurementValues, with one record per selected channel and sample, grouped channel by
' channel. The file is opened and closed here only when lhandle is 0; otherwise the caller's open
' handle is used and left open. The steps run in order: file, timing and channel-count
' information; then the channel selection into parallel arrays; then one timestamp per sample,
' written to the caller's sDate, sTime, sTimeEasy and sTimeMsec arrays; then each channel's
' values, alarms and status, merged with events by serial number. bDemoVersion defaults to True.
Imports System.Text

Partial Module DLLGXFileAccessFkt
    ''' <summary>
    ''' Read MeasurementData to handle
    ''' </summary>
    ''' <param name="lhandle">
    ''' lhandle=0 File will be opened/closed by function
    ''' lhandle>0 File will be handled by calling routine (must be opened/closed by calling routine)
    ''' </param>
    Friend Function GXGetMeasDataEx(ByVal lhandle As Integer,
                                    ByVal sFileName As String,
                                    ByRef sDate() As String,
                                    ByRef sTime() As String,
                                    ByRef sTimeEasy() As String,
                                    ByRef sTimeMsec() As String,
                                    Optional ByRef sIncludeChannel() As String = Nothing,
                                    Optional ByRef sExcludeChannel() As String = Nothing,
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)

        ' Log text for the Catch block. It starts with the method name and the file path, and the
        ' error line, loop counters and exception are added there before it goes to the event log.
        Dim sbComment As System.Text.StringBuilder
        ' Handle used for every file call: a copy of lhandle when the caller supplies one,
        ' otherwise the handle filled by DllGXFAOpenFile. The close after the Try block runs only
        ' for lhandle = 0, so a caller's handle stays open.
        Dim lHandleX As Integer
        ' Created before the Try block so the Catch block can reset AlarmStatus even if no sample
        ' was reached. Inside the sample loop a new object is made for each record, so the records
        ' in the list never share an instance.
        Dim dynMeasValues As cls_ListMeasurementValues
        ' Result list. Records are appended channel by channel, all samples of one selected
        ' channel before the next, so its length is selected channels × iDataNum. After a caught
        ' error it holds the records added before the failure.
        Dim dynMeasValuesList As List(Of cls_ListMeasurementValues)
        ' Loop counter over file channels during selection and over selected channels during
        ' output; its value at a failure is written to the log.
        Dim i As Integer
        ' Sample index within the current channel, also logged on error.
        Dim j As Integer
        ' Position of the minimum in the interleaved min/max arrays, k = 2 × j, so for j = 3 the
        ' pair is elements 6 and 7. It stays 0 when one value per sample is read.
        Dim k As Integer
        ' Zero-based position of the channel in the file. It is kept in alchIndexInFile and later
        ' handed to the data readers as chIdxInFile.
        Dim iChannelIndexInFile As Integer

10:     sbComment = New System.Text.StringBuilder
20:     sbComment.Append("DLLGXFileAccessFkt.GXGetMeasDataEx").AppendLine()
30:     sbComment.Append(sFileName).AppendLine()
40:     lHandleX = 0
50:
60:     dynMeasValuesList = New List(Of cls_ListMeasurementValues)
70:     dynMeasValues = New cls_ListMeasurementValues
80:     i = 0
90:     j = 0
100:    k = 0
110:
120:
        ' Number of samples per channel, from DllGXFAGetCommonInfo. Every per-sample array gets
        ' upper bound iDataNum, one slot more than the loops 0 to iDataNum - 1 fill. With 0, no
        ' records are produced, though slot 0 still gets the start time.
        Dim iDataNum As Integer
        ' Millisecond part of the start time, returned by DllGXFAGetConnectInfo into this local
        ' rather than a DLLGXFileAccess field.
        Dim lStartTimeMsec As Integer
        Dim li_TotalCh As Integer           'number of measuring channels + number of math channels + number of communication channels.
        Dim li_MeasNum As Integer           'number of measuring channel
        Dim li_MathNum As Integer           'number of math channel
        ' A negative communication count is clamped to 0 here, and the channel loops use this clamped
        ' value rather than commNum.
        Dim li_CommNum As Integer           'number of communication channel

        ' Step added to the combined seconds-and-milliseconds value for each sample, so it acts as
        ' a millisecond interval: a start of 12345 s 250 ms with a step of 500 gives 12345750 for
        ' sample 1 and 12346250 for sample 2.
        Dim iScanInterval As Long
        ' Start second, taken only from the low part of startTimeSec.
        Dim iStartTimeSecTotal As Long
        ' Start milliseconds, formatted with three digits when joined to the seconds, so 7 ms
        ' becomes 007.
        Dim iStartTimeMsecTotal As Long

        ' False means each reader returns a minimum and a maximum per sample, interleaved, so its
        ' array holds twice iDataNum values. True means a single value, stored as both minimum and
        ' maximum. The flag is also passed to every reader.
        Dim bOneValuePerSample As Boolean

        ' Zero-based file position of each selected channel. The array is String, so the integer
        ' is kept as text and turned back with Val and CInt before each read.
        Dim alchIndexInFile() As String
        ' Decimal places per channel. Short and Long raw values are divided by 10 ^ deciPos, so a
        ' raw 1234 with 2 places gives 12.34; Bool values are not scaled.
        Dim alchDeciPos() As Integer
        ' Picks the reader in the output loop: Bool and Short have their own readers, and every
        ' other type code goes to the Long reader.
        Dim alchDataType() As Integer
        ' Raw channel type code, stored in each record both as is and as the text from
        ' fkt_getsChannelType.
        Dim alchType() As Integer
        Dim alchLinearMin() As Object
        Dim alchLinearMax() As Object

        ' Channel name after filtering with sTextChars. This is the same text that decided the
        ' channel number, not the raw name from the file.
        Dim allchStringName() As String
        ' Tag, tag comment and unit are copied unchanged into every record of the channel.
        Dim allchStringTag() As String
        Dim allchStringTagComment() As String
        Dim allchStringUnit() As String

        ' Filtered channel name; its prefix picks the number range used to match against the
        ' include and exclude lists.
        Dim actChan As String
        ' Channel number derived from the name: a name starting with CHA gets 1000 plus its
        ' digits, CHC gets 2000 plus its digits, and any other name just its digits. If the digits
        ' give 5, CHA yields 1005 and CHC yields 2005. Val returns 0 for empty text, so a name
        ' with no digits left gets 0, 1000 or 2000.
        Dim lngChan As Integer
        ' Last filled slot of the channel arrays, -1 when none is filled. Each selection pass
        ' resets it to -1 and sizes the arrays with ReDim Preserve, which also shrinks them when a
        ' later pass keeps fewer channels.
        Dim iIndex As Integer

        ' Include entries are compared as text with lngChan.ToString, so a channel numbered 1005
        ' is kept by the entry 1005 but not by CHA005 or 01005.
        Dim includeList As List(Of String)
        ' The exclude pass runs after the include pass and starts again from slot 0. When both
        ' lists are given, the channels kept are those not excluded, and the include selection
        ' does not reach the result.
        Dim excludeList As List(Of String)

        ' All channel arrays are grown together with the same iIndex. The output loop indexes
        ' every one of them by i up to iIndex, the last channel selected, so they must stay the
        ' same length.
        Dim alchChannel() As Integer

        ' Sample count requested from every reader, equal to iDataNum.
        Dim iRealNumOfMainMeasValues As Integer
        ' Number of selected channels. When it is 0 the output loop is skipped and an empty list
        ' is returned, although timestamps and events are still read.
        Dim lMaxArrayLength As Integer

        ' Scaled minimum and maximum of each sample of the current channel; reallocated for each
        ' channel before its reader runs.
        Dim dblResult_MinNormalized() As Double
        Dim dblResult_MaxNormalized() As Double

        ' Text forms of the scaled values as produced by Double.ToString.
        Dim strResult_MinNormalized() As String
        ' In demo mode, samples 0, 5, 10 and so on of each channel get 0 values and DEMO texts.
        ' The shared sDate, sTime, sTimeEasy and date-time entries at those positions are
        ' overwritten with DEMO for the caller as well, and the event fields of every record are
        ' replaced.
        Dim strResult_MaxNormalized() As String

        ' UTC seconds per sample, filled by the time conversion and stored as lTimeInSec.
        Dim arrTimestampUTC() As Long
        ' Millisecond part per sample: the start milliseconds for slot 0, then the last three
        ' digits of each combined value.
        Dim obArrayTimeStampMSec() As Long
        ' Combined value of seconds × 1000 + milliseconds. Slot 0 is built by joining texts, so
        ' 12345 and 250 give 12345250. Later slots add iScanInterval to the previous slot, so a
        ' carry past 999 ms moves into the seconds.
        Dim arrTimestampSecMsec() As Long

        ' Receives the date-time text from the time conversion. It feeds sDateTime and is parsed
        ' into dtDateTime.
        Dim strDateTime() As String
        ' Alarm byte per sample, filled from the reader through a text conversion; a value that
        ' does not fit a Byte raises an exception into the Catch block. The array is reused across
        ' channels and zeroed at every fifth sample in demo mode.
        Dim byteAlarmStatus() As Byte
        Dim int_array_Status() As Integer

        ' Second and millisecond parts for the time conversion, split from the combined value as
        ' text: 12345750 gives 12345 from all but the last three characters and 750 from the last
        ' three.
        Dim lActTimeInSec As Long
        Dim lActTimeInMSec As Long

        Dim dtActDateTime As Date
        ' Date parsed from strDateTime. The record's dtDateTime is set only when parsing succeeds,
        ' so a DEMO text leaves it at the new object's own value.
        Dim dtParsedDateTime As Date

        ' First event whose message serial equals the sample's serial startSerial.low + j, or
        ' Nothing when no event has that serial.
        Dim evSingleResult As cls_ListEvents
        ' Events read once by GXGetEventInfoEx with the caller's lhandle rather than lHandleX,
        ' then searched with Find for every sample of every selected channel.
        Dim aclsListEvents As List(Of cls_ListEvents)

        ' Reader results are handled as System.Array, read with GetValue and converted with
        ' Convert.ToInt32.
        Dim arrBoolValues As Array
        Dim arrShortValues As Array
        Dim arrLongValues As Array
        Dim arrAlarmValues As Array
        Dim arrStatusValues As Array

        ' The Catch block only logs, so the code after End Try still closes a self-opened file and
        ' returns the records collected so far. Err.Erl reports the numeric label of the last
        ' labelled line reached, which is why the lines carry numbers.
        Try
130:        lHandleX = lhandle
140:        If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lHandleX)
150:
160:
170:
180:        iScanInterval = 0
190:        iStartTimeSecTotal = 0
200:        iStartTimeMsecTotal = 0
210:        bOneValuePerSample = False

            'file connection information
220:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(lHandleX, DLLGXFileAccess.fileSerial, DLLGXFileAccess.fileType, DLLGXFileAccess.guid(0), DLLGXFileAccess.fileguid(0), DLLGXFileAccess.hardwareID, DLLGXFileAccess.timeChangeFlag, DLLGXFileAccess.startSerial, DLLGXFileAccess.endSerial, DLLGXFileAccess.startTimeSec, lStartTimeMsec, DLLGXFileAccess.endTimeSec, DLLGXFileAccess.endTimeMsec, DLLGXFileAccess.startFactor, DLLGXFileAccess.endFactor)

230:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lHandleX, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)

240:        Select Case DLLGXFileAccess.fileType
                ' Display files store a minimum and a maximum for each sample.
                Case DLLGXFileAccess.DLLGXFA_FTYPE_Display
                    bOneValuePerSample = False
250:
                ' Event files store one value per sample. Any other file type keeps the False set
                ' earlier and is read as min/max pairs.
                Case DLLGXFileAccess.DLLGXFA_FTYPE_Event
                    bOneValuePerSample = True
260:
            End Select

270:        iScanInterval = DLLGXFileAccess.scanInterval
280:        iStartTimeSecTotal = DLLGXFileAccess.startTimeSec.low
290:        iStartTimeMsecTotal = lStartTimeMsec

            'files channel information per channel type
300:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelNumInfo(lHandleX, DLLGXFileAccess.measNum, DLLGXFileAccess.mathNum, DLLGXFileAccess.commNum)

310:        li_MeasNum = DLLGXFileAccess.measNum
320:        li_MathNum = DLLGXFileAccess.mathNum
330:        li_CommNum = IIf(DLLGXFileAccess.commNum >= 0, DLLGXFileAccess.commNum, 0)
340:        iDataNum = DLLGXFileAccess.dataNum
350:        li_TotalCh = DLLGXFileAccess.measNum + DLLGXFileAccess.mathNum + DLLGXFileAccess.commNum

360:        ReDim alchIndexInFile(0)
370:        ReDim alchDeciPos(0)
380:        ReDim alchDataType(0)
390:        ReDim alchType(0)
440:        ReDim alchLinearMin(0)
450:        ReDim alchLinearMax(0)
400:        ReDim allchStringName(0)
410:        ReDim allchStringTag(0)
420:        ReDim allchStringTagComment(0)
430:        ReDim allchStringUnit(0)
460:
470:
480:        iIndex = -1
490:
500:

510:        If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
520:            For i = 0 To li_MathNum + li_MeasNum + li_CommNum - 1
530:                iChannelIndexInFile = i

540:                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(lHandleX, iChannelIndexInFile, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName,
                                   DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

550:                actChan = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sTextChars, True)

560:                If actChan.StartsWith("CHA") Then
570:                    lngChan = 1000 + Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
580:
                    ElseIf actChan.StartsWith("CHC") Then
590:                    lngChan = 2000 + Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
600:
                    Else
610:                    lngChan = Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
620:
                    End If

630:                iIndex = iIndex + 1
640:                ReDim Preserve alchIndexInFile(iIndex)
650:                ReDim Preserve alchDeciPos(iIndex)
660:                ReDim Preserve alchDataType(iIndex)
670:                ReDim Preserve alchChannel(iIndex)
680:                alchChannel(iIndex) = lngChan
690:                alchIndexInFile(iIndex) = iChannelIndexInFile
700:                alchDataType(iIndex) = DLLGXFileAccess.dataType
710:                alchDeciPos(iIndex) = DLLGXFileAccess.deciPos
720:                ReDim Preserve alchType(iIndex)
730:                alchType(iIndex) = DLLGXFileAccess.chType
740:                ReDim Preserve alchLinearMin(iIndex)
750:                ReDim Preserve alchLinearMax(iIndex)
760:                ReDim Preserve allchStringName(iIndex)
770:                allchStringName(iIndex) = actChan
780:                ReDim Preserve allchStringTag(iIndex)
790:                allchStringTag(iIndex) = DLLGXFileAccess.tagNo
800:                ReDim Preserve allchStringTagComment(iIndex)
810:                allchStringTagComment(iIndex) = DLLGXFileAccess.tagComment
820:                ReDim Preserve allchStringUnit(iIndex)
830:                allchStringUnit(iIndex) = DLLGXFileAccess.unit
840:
                Next
850:
            End If

860:        If Not IsNothing(sIncludeChannel) Then
870:            iIndex = -1
880:            includeList = clsConvert.ConvArray2ListObject(sIncludeChannel)

890:            For i = 1 To li_MathNum + li_MeasNum + li_CommNum
900:                iChannelIndexInFile = i - 1

910:                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(lHandleX, iChannelIndexInFile, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName,
                                             DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

920:                actChan = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sTextChars, True)

930:                If actChan.StartsWith("CHA") Then
940:                    lngChan = 1000 + Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
950:
                    ElseIf actChan.StartsWith("CHC") Then
960:                    lngChan = 2000 + Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
970:
                    Else
980:                    lngChan = Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
990:
                    End If

1000:               If includeList.Contains(lngChan.ToString) Then
1010:                   iIndex = iIndex + 1
1020:                   ReDim Preserve alchIndexInFile(iIndex)
1030:                   ReDim Preserve alchDeciPos(iIndex)
1040:                   ReDim Preserve alchDataType(iIndex)
1050:                   ReDim Preserve alchChannel(iIndex)
1060:                   alchChannel(iIndex) = lngChan
1070:                   alchIndexInFile(iIndex) = iChannelIndexInFile
1080:                   alchDataType(iIndex) = DLLGXFileAccess.dataType
1090:                   alchDeciPos(iIndex) = DLLGXFileAccess.deciPos
1100:                   ReDim Preserve alchType(iIndex)
1110:                   alchType(iIndex) = DLLGXFileAccess.chType
1120:                   ReDim Preserve allchStringName(iIndex)
1130:                   allchStringName(iIndex) = actChan
1140:                   ReDim Preserve allchStringTag(iIndex)
1150:                   allchStringTag(iIndex) = DLLGXFileAccess.tagNo
1160:                   ReDim Preserve allchStringTagComment(iIndex)
1170:                   allchStringTagComment(iIndex) = DLLGXFileAccess.tagComment
1180:                   ReDim Preserve allchStringUnit(iIndex)
1190:                   allchStringUnit(iIndex) = DLLGXFileAccess.unit
1200:
                    End If
1210:
                Next
1220:
            End If

1230:       If Not IsNothing(sExcludeChannel) Then
1240:           iIndex = -1
1250:           excludeList = clsConvert.ConvArray2ListObject(sExcludeChannel)

1260:           For i = 1 To li_MathNum + li_MeasNum + li_CommNum
1270:               iChannelIndexInFile = i - 1

1280:               dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(lHandleX, iChannelIndexInFile, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName,
                                            DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

1290:               actChan = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sTextChars, True)

1300:               If actChan.StartsWith("CHA") Then
1310:                   lngChan = 1000 + Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
1320:
                    ElseIf actChan.StartsWith("CHC") Then
1330:                   lngChan = 2000 + Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
1340:
                    Else
1350:                   lngChan = Val(DllDXFileAccess.fkt_StrFilter(actChan, "0123456789", True))
1360:
                    End If

1370:               If Not excludeList.Contains(lngChan.ToString) Then
1380:                   iIndex = iIndex + 1
1390:                   ReDim Preserve alchIndexInFile(iIndex)
1400:                   ReDim Preserve alchDeciPos(iIndex)
1410:                   ReDim Preserve alchDataType(iIndex)
1420:                   ReDim Preserve alchChannel(iIndex)
1430:                   alchChannel(iIndex) = lngChan
1440:                   alchIndexInFile(iIndex) = iChannelIndexInFile
1450:                   alchDataType(iIndex) = DLLGXFileAccess.dataType
1460:                   alchDeciPos(iIndex) = DLLGXFileAccess.deciPos
1470:                   ReDim Preserve alchType(iIndex)
1480:                   alchType(iIndex) = DLLGXFileAccess.chType
1490:                   ReDim Preserve allchStringName(iIndex)
1500:                   allchStringName(iIndex) = actChan
1510:                   ReDim Preserve allchStringTag(iIndex)
1520:                   allchStringTag(iIndex) = DLLGXFileAccess.tagNo
1530:                   ReDim Preserve allchStringTagComment(iIndex)
1540:                   allchStringTagComment(iIndex) = DLLGXFileAccess.tagComment
1550:                   ReDim Preserve allchStringUnit(iIndex)
1560:                   allchStringUnit(iIndex) = DLLGXFileAccess.unit
1570:
                    End If
1580:
                Next
1590:
            End If

1600:
1610:
1620:       iRealNumOfMainMeasValues = iDataNum
1630:
1640:       lMaxArrayLength = iIndex + 1

1650:       ReDim dblResult_MinNormalized(iDataNum)
1660:       ReDim dblResult_MaxNormalized(iDataNum)
1670:       ReDim strResult_MinNormalized(iDataNum)
1680:       ReDim strResult_MaxNormalized(iDataNum)
1690:       ReDim arrTimestampUTC(iDataNum)
1700:       ReDim obArrayTimeStampMSec(iDataNum)
1710:       ReDim arrTimestampSecMsec(iDataNum)
1720:       ReDim sDate(iDataNum)
1730:       ReDim sTime(iDataNum)
1740:       ReDim sTimeEasy(iDataNum)
1750:       ReDim sTimeMsec(iDataNum)
1760:
1770:       ReDim strDateTime(iDataNum)
1780:       ReDim byteAlarmStatus(iDataNum)
1790:       ReDim int_array_Status(iDataNum)
1800:
1810:
1820:
1830:
1840:       arrTimestampSecMsec(0) = iStartTimeSecTotal.ToString() & iStartTimeMsecTotal.ToString("000")
1850:       obArrayTimeStampMSec(0) = iStartTimeMsecTotal
1860:       lActTimeInSec = iStartTimeSecTotal
1870:       lActTimeInMSec = iStartTimeMsecTotal
1880:       Call ConvertSmartDacRecorderTimeInSecToDateTime(lActTimeInSec, lActTimeInMSec, dtActDateTime, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sDate(0), sTime(0), sTimeEasy(0), strDateTime(0), sTimeMsec(0), arrTimestampUTC(0))

1890:       For i = 1 To iDataNum - 1
1900:           arrTimestampSecMsec(i) = arrTimestampSecMsec(i - 1) + iScanInterval
1910:           lActTimeInSec = Left(arrTimestampSecMsec(i).ToString, arrTimestampSecMsec(i).ToString.Length - 3)
1920:           lActTimeInMSec = Right(arrTimestampSecMsec(i).ToString, 3)
1930:           Call ConvertSmartDacRecorderTimeInSecToDateTime(lActTimeInSec, lActTimeInMSec, dtActDateTime, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sDate(i), sTime(i), sTimeEasy(i), strDateTime(i), sTimeMsec(i), arrTimestampUTC(i))
1940:           obArrayTimeStampMSec(i) = lActTimeInMSec
1950:
            Next

1960:
1970:       aclsListEvents = New List(Of cls_ListEvents)
1980:       aclsListEvents = GXGetEventInfoEx(lhandle, sFileName, bDemoVersion)
1990:
2000:
2010:

2060:       For i = 0 To lMaxArrayLength - 1
                ' Cleared per channel, so slots that a channel's reader leaves unfilled hold no
                ' value of the channel before.
2020:           ReDim dblResult_MinNormalized(iDataNum)
2030:           ReDim dblResult_MaxNormalized(iDataNum)
2040:           ReDim strResult_MinNormalized(iDataNum)
2050:           ReDim strResult_MaxNormalized(iDataNum)
2070:           DLLGXFileAccess.chIdxInFile = CInt(Val(alchIndexInFile(i)))

2080:           If bOneValuePerSample Then
2090:               If alchDataType(i) = DLLGXFileAccess.DLLGXFA_DATATYPE_Bool Then
2100:                   arrBoolValues = DllGXFAGetBoolDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2110:                   For j = 0 To DLLGXFileAccess.realNum - 1
2120:                       dblResult_MinNormalized(j) = Convert.ToInt32(arrBoolValues.GetValue(j))
2130:                       dblResult_MaxNormalized(j) = dblResult_MinNormalized(j)
2140:                       strResult_MinNormalized(j) = dblResult_MinNormalized(j).ToString
2150:                       strResult_MaxNormalized(j) = dblResult_MaxNormalized(j).ToString
2160:
                        Next
2170:
                    ElseIf alchDataType(i) = DLLGXFileAccess.DLLGXFA_DATATYPE_Short Then
2180:                   arrShortValues = DllGXFAGetShortDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2190:                   For j = 0 To DLLGXFileAccess.realNum - 1
2200:                       dblResult_MinNormalized(j) = Convert.ToInt32(arrShortValues.GetValue(j)) / 10 ^ alchDeciPos(i)
2210:                       dblResult_MaxNormalized(j) = dblResult_MinNormalized(j)
2220:                       strResult_MinNormalized(j) = dblResult_MinNormalized(j).ToString
2230:                       strResult_MaxNormalized(j) = dblResult_MaxNormalized(j).ToString
2240:
                        Next
2250:
                    Else
2260:                   arrLongValues = DllGXFAGetLongDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2270:                   For j = 0 To DLLGXFileAccess.realNum - 1
2280:                       dblResult_MinNormalized(j) = Convert.ToInt32(arrLongValues.GetValue(j)) / 10 ^ alchDeciPos(i)
2290:                       dblResult_MaxNormalized(j) = dblResult_MinNormalized(j)
2300:                       strResult_MinNormalized(j) = dblResult_MinNormalized(j).ToString
2310:                       strResult_MaxNormalized(j) = dblResult_MaxNormalized(j).ToString
2320:
                        Next
2330:
                    End If
2340:
                Else
2350:               k = 0
2360:               If alchDataType(i) = DLLGXFileAccess.DLLGXFA_DATATYPE_Bool Then
2370:                   arrBoolValues = DllGXFAGetBoolDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2380:                   For j = 0 To iDataNum - 1
2390:                       k = j * 2
2400:                       dblResult_MinNormalized(j) = Convert.ToInt32(arrBoolValues.GetValue(k))
2410:                       dblResult_MaxNormalized(j) = Convert.ToInt32(arrBoolValues.GetValue(k + 1))
2420:                       strResult_MinNormalized(j) = dblResult_MinNormalized(j).ToString
2430:                       strResult_MaxNormalized(j) = dblResult_MaxNormalized(j).ToString
2440:
                        Next
2450:
                    ElseIf alchDataType(i) = DLLGXFileAccess.DLLGXFA_DATATYPE_Short Then
2460:                   arrShortValues = DllGXFAGetShortDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2470:                   For j = 0 To iDataNum - 1
2480:                       k = j * 2
2490:                       dblResult_MinNormalized(j) = Convert.ToInt32(arrShortValues.GetValue(k)) / 10 ^ alchDeciPos(i)
2500:                       dblResult_MaxNormalized(j) = Convert.ToInt32(arrShortValues.GetValue(k + 1)) / 10 ^ alchDeciPos(i)
2510:                       strResult_MinNormalized(j) = dblResult_MinNormalized(j).ToString
2520:                       strResult_MaxNormalized(j) = dblResult_MaxNormalized(j).ToString
2530:
                        Next
2540:
                    Else
2550:                   arrLongValues = DllGXFAGetLongDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2560:                   For j = 0 To iDataNum - 1
2570:                       k = j * 2
2580:                       dblResult_MinNormalized(j) = Convert.ToInt32(arrLongValues.GetValue(k)) / 10 ^ alchDeciPos(i)
2590:                       dblResult_MaxNormalized(j) = Convert.ToInt32(arrLongValues.GetValue(k + 1)) / 10 ^ alchDeciPos(i)
2600:                       strResult_MinNormalized(j) = dblResult_MinNormalized(j).ToString
2610:                       strResult_MaxNormalized(j) = dblResult_MaxNormalized(j).ToString
2620:
                        Next
2630:
                    End If
2640:
                End If
2650:

2660:           arrAlarmValues = DllGXFAGetAlarmDataEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2670:           For j = 0 To iDataNum - 1
2680:               byteAlarmStatus(j) = CByte(Convert.ToString(arrAlarmValues.GetValue(j)))
2690:
                Next
2700:

2710:           arrStatusValues = DllGXFAGetStatusEx(lHandleX, DLLGXFileAccess.chIdxInFile, 0, iRealNumOfMainMeasValues, DLLGXFileAccess.realNum, bOneValuePerSample)
2720:           For j = 0 To iDataNum - 1
2730:               int_array_Status(j) = Convert.ToInt32(arrStatusValues.GetValue(j))
2740:
                Next

2750:           For j = 0 To iDataNum - 1
2760:               dynMeasValues = New cls_ListMeasurementValues
2770:               dynMeasValues.lSerial = DLLGXFileAccess.startSerial.low + j

2780:               evSingleResult = aclsListEvents.Find(Function(ev) ev.lEventMsgSerial = DLLGXFileAccess.startSerial.low + j)

2790:               If IsNothing(evSingleResult) Then
2800:                   dynMeasValues.lEventMessageNo = 0
2810:                   dynMeasValues.lEventUserInfo = 0
2820:                   dynMeasValues.sEventStr = ""
2830:                   dynMeasValues.sEventUser = ""
2840:                   dynMeasValues.sEventActDataType = ""
2850:
                    Else
2860:                   dynMeasValues.lEventMessageNo = evSingleResult.lEventMessageNo
2870:                   dynMeasValues.lEventUserInfo = evSingleResult.lEventUserInfo
2880:                   dynMeasValues.sEventStr = evSingleResult.sEventStr
2890:                   dynMeasValues.sEventUser = evSingleResult.sEventUser
2900:                   dynMeasValues.sEventActDataType = evSingleResult.sEventActDataType
2910:
                    End If

2920:               If bDemoVersion And j Mod 5 = 0 Then
2930:                   dblResult_MinNormalized(j) = 0
2940:                   dblResult_MaxNormalized(j) = 0
2950:                   strResult_MinNormalized(j) = "DEMO"
2960:                   strResult_MaxNormalized(j) = "DEMO"
2970:                   sDate(j) = "DEMO"
2980:                   strDateTime(j) = "DEMO"
2990:                   sTime(j) = "DEMO"
3000:                   sTimeEasy(j) = "DEMO"
3010:                   byteAlarmStatus(j) = 0
3020:
                    End If

3030:               If bDemoVersion Then
3040:                   dynMeasValues.lEventMessageNo = 0
3050:                   dynMeasValues.lEventUserInfo = 0
3060:                   dynMeasValues.sEventStr = "DEMO"
3070:                   dynMeasValues.sEventUser = "DEMO"
3080:                   dynMeasValues.sEventActDataType = "DEMO"
3090:
                    End If

3100:               dynMeasValues.AlarmStatus = byteAlarmStatus(j)
3110:               dynMeasValues.Channel = alchChannel(i)
3120:               dynMeasValues.ChannelIndex = DLLGXFileAccess.chIdxInFile
3130:               dynMeasValues.ValueMin = dblResult_MinNormalized(j)
3140:               dynMeasValues.ValueMax = dblResult_MaxNormalized(j)
3150:               dynMeasValues.ValueMinObj = strResult_MinNormalized(j)
3160:               dynMeasValues.ValueMaxObj = strResult_MaxNormalized(j)
3170:               dynMeasValues.DecPoint = alchDeciPos(i)
3180:               dynMeasValues.lTimeInSec = arrTimestampUTC(j)
3190:               dynMeasValues.lTimeInMSec = obArrayTimeStampMSec(j)
3200:               dynMeasValues.lTimeInSecMsec = arrTimestampSecMsec(j)
3210:               dynMeasValues.sDate = sDate(j)
3220:               dynMeasValues.sDateTime = strDateTime(j)
3221:               If Date.TryParse(strDateTime(j), dtParsedDateTime) Then
                        ' Date.TryParse follows the current culture, so whether dtDateTime is set
                        ' depends on how that culture reads the text from the time conversion.
                        dynMeasValues.dtDateTime = dtParsedDateTime
                    End If
3230:               dynMeasValues.sTime = sTime(j)
3240:               dynMeasValues.sTimeEasy = sTimeEasy(j)
3250:               dynMeasValues.sTimeMsec = sTimeMsec(j)
3260:               dynMeasValues.MeasurementIndex = j
3270:               dynMeasValues.sChannelTyp = fkt_getsChannelType(alchType(i))
3280:               dynMeasValues.lChannelTyp = alchType(i)
3290:               dynMeasValues.sChannelName = allchStringName(i)
3300:               dynMeasValues.sChannelTAG = allchStringTag(i)
3310:               dynMeasValues.sChannelTAGComment = allchStringTagComment(i)
3320:               dynMeasValues.sChannelUnit = allchStringUnit(i)
3330:               dynMeasValuesList.Add(dynMeasValues)
3340:
                Next
3350:
            Next
3360:
3370:
        Catch ex As Exception
3380:       sbComment.Append("Error line: " & Err.Erl).AppendLine()
3390:       sbComment.Append("chIdxInFile: " & DLLGXFileAccess.chIdxInFile.ToString).AppendLine()
3400:       sbComment.Append("realNum= " & DLLGXFileAccess.realNum.ToString).AppendLine()
3410:       sbComment.Append("i= " & i.ToString).AppendLine()
3420:       sbComment.Append("j= " & j.ToString).AppendLine()
3430:       sbComment.Append("k= " & k.ToString).AppendLine()
3440:       sbComment.Append(ex.ToString).AppendLine()
3450:       clsLog.Eventlog(sbComment, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
3460:       dynMeasValues.AlarmStatus = 0
3470:
        End Try

3480:   If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(lHandleX)
3490:   Return dynMeasValuesList
    End Function

End Module
