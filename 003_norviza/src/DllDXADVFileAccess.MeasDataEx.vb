' Reads the samples of one recorder data file through the DllDXADV calls and returns them as a
' flat list of cls_ListMeasurementValues, one entry per selected channel and sample. A zero handle
' makes the function open the file itself and close it at the end; a non-zero handle is used as
' given and left open. The header calls run first. One of the selection passes then builds packed
' parallel per-channel arrays. Timestamps are read once from the first selected channel, and each
' selected channel's raw values are read and scaled by its decimals and scale type. The ByRef date
' and time arrays are filled as a side result, and any exception is logged with the last line
' label while the list built so far is still returned.
Imports System.Text

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' Entries come in channel-major order: all samples of the first selected channel, then all of
    ''' the next, so 3 channels with 100 samples give 300 entries whose MeasurementIndex runs 0 to
    ''' 99 three times. When bDemoVersion is left out it is True and the demo masking below applies.
    ''' sDate, sTime, sTimeEasy and sTimeMsec are reallocated here, so arrays passed in are
    ''' replaced, not extended.
    ''' </summary>
    Friend Function DXADVGetMeasDataEx(ByVal lhandle As Long, sFileName As String,
                                       ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                       Optional ByRef sIncludeChannel() As String = Nothing,
                                       Optional ByRef sExcludeChannel() As String = Nothing,
                                       Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        ' 07.12.2021
10:
        ' Collects the function name and file name up front, so that an error log entry names the
        ' file being read.
        Dim sb As New StringBuilder
20:
        sb.Append("DllDXADVFileAccess.DXADVGetMeasDataEx").AppendLine()
30:
        sb.Append(sFileName).AppendLine()

40:

50:
        ' Daten Messdaten 
        Dim lstMeasurementValues As New List(Of cls_ListMeasurementValues)

60:
70:
        ' Daten Channelinformationen 
        Dim lstMesurementChannelInfo As New List(Of cls_ListMeasurementChannelInfo)
        ' Holds the handle actually used for every read, which is either the caller's handle or
        ' the one opened below.
        Dim lHandleFile As Integer
80:
        Try
            Dim i As Integer ' LoopVariable
            Dim j As Integer
            Dim iChannelIndex As Integer

            Dim oChannelInfo As cls_ListMeasurementChannelInfo
            Dim iDataNum As Integer
            Dim iChannelNum As Int16

            Dim dblValueMin() As Double
            Dim dblValueMax() As Double

            Dim strChIndex() As String
            Dim strCHNAME() As String
            Dim iChNo() As Integer
            Dim iChType() As Integer

            Dim strCHTAG_1() As String
            Dim strCHTAG_2() As String

            Dim strCHUNIT() As String

            Dim iDec() As Integer
            Dim iData() As Short
            Dim iLinScl() As Integer
            Dim iMin() As Integer
            Dim iMax() As Integer
            Dim iLogMin() As Integer
            Dim iLogMax() As Integer
            Dim iyAxis() As Integer

            Dim sDateTime() As String
            Dim bAlarmStatus() As Byte

            Dim iTimeInSec() As Integer
            Dim iTimeInMSec() As Integer

            Dim iStartTime As Integer
            Dim iStartMsec As Integer

            Dim iFileChIndex As Integer
            Dim iMinMax As Integer

            Dim strCH_ID As String
            Dim intCH_ID As Integer

90:

100:
            lHandleFile = lhandle

110:
            ' The open is tied to the same lhandle = 0 test as the close after the Try, so a file
            ' opened here is not left open and a caller's handle is not closed.
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lHandleFile)
            End If

120:

130:

140:

150:

160:

170:
            ' Stays False unless the file type's last hex digit is 1. False makes the value loop
            ' read a second, max series per channel; True makes each max equal its min.
            Dim bTimeChange As Boolean = False

180:
            ' Fills shared variables declared outside this function; of these, iStartTime seeds
            ' the sample time, fileType picks the time mode and timeChangeCnt goes to the time
            ' conversion.
            DllDXADVGetCnctInfo(lHandleFile, serialNo.Value, startDataNo, endDataNo, iStartTime, startmsec,
                              endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)

190:
            ' Hex gives digits without a prefix, e.g. a fileType of 33 becomes "21", whose last
            ' character "1" sets bTimeChange to True.
            dy_sFileType = Hex(fileType)

200:
            ' Any last digit other than 1 or 2 falls through and leaves bTimeChange False.
            Select Case Right(dy_sFileType, 1)
                Case "1"
                    bTimeChange = True
210:
                Case "2"
                    bTimeChange = False
220:
            End Select
            ' SampleDataInfo lesen 
230:
            ' dataNum sets how many samples each channel yields; channelNum is later replaced by
            ' the count of selected channels.
            DllDXADVGetSampleDataInfo(lHandleFile, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
240:
            iDataNum = dataNum
250:
            iChannelNum = channelNum
260:
            ' Each per-channel array starts with one slot so ReDim Preserve below can grow it; a
            ' selection pass overwrites slot 0 when it keeps at least one channel.
            ReDim strChIndex(0)
270:
            ReDim iDec(0)
280:
            ReDim iChType(0)
290:
300:
310:
320:
            ReDim strCHNAME(0)
330:
            ReDim strCHTAG_1(0)
340:
            ReDim strCHTAG_2(0)
350:
            ReDim strCHUNIT(0)
360:
370:
380:

            ' Index of the last filled slot in the parallel per-channel arrays; it stays -1 when
            ' no channel is selected, which gives a selected count of zero.
            Dim iChIndex As Integer = -1
390:
            ' GetChannelNumInfo 
            DllDXADVGetChannelNumInfo(lHandleFile, totalNum, measChNum, mathChNum, extChNum)
400:
            Dim iMeasChNum As Integer = measChNum
410:
            Dim iMathChNum As Integer = mathChNum


420:
            ' A negative extension count is treated as zero so it cannot shorten the channel range
            ' walked by the loops below.
            Dim iExtChNum As Integer = IIf(extChNum >= 0, extChNum, 0)
430:

440:

450:

460:
470:
480:
490:
500:
510:
            ' With neither list every channel is taken; an include list keeps channels whose
            ' number is listed, and an exclude list drops them. When both lists are given the
            ' exclude pass runs last, clears the list and restarts the arrays at slot 0, so its
            ' selection wins.
            If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
                ' Alle Kanäle 
520:
                ' Liste löschen
                lstMesurementChannelInfo.Clear()

530:
                ' File channel indexes run from 0 to the sum of math, measured and extension
                ' channels minus one, e.g. 2 math, 8 measured and 0 extension channels give
                ' indexes 0 to 9.
                For iChannelIndex = 0 To iMathChNum + iMeasChNum + iExtChNum - 1
540:
                    ' GetChannelInfo
                    chIndex = iChannelIndex
550:
                    ' Loads one channel's header into shared variables, which the lines below copy
                    ' into slot iChIndex of each parallel array and into a new channel info
                    ' object.
                    DllDXADVGetChannelInfo(lHandleFile, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
560:
                    strCH_ID = DllDXFileAccess.fkt_StrFilter(chname.Value, sTextChars, True)
570:
                    ' The name is passed through fkt_StrFilter with the digit set and converted by
                    ' Val; this number, not the file index, identifies the channel for the include
                    ' and exclude lists and for the Channel field of each result.
                    intCH_ID = Val(DllDXFileAccess.fkt_StrFilter(strCH_ID, "0123456789", True))
580:
                    iChIndex = iChIndex + 1

590:
                    ReDim Preserve strChIndex(iChIndex)
600:
                    ' The file index is kept as text and turned back into a number with Val when
                    ' the channel's data is read.
                    strChIndex(iChIndex) = chIndex
610:
                    ReDim Preserve iDec(iChIndex)
620:
                    iDec(iChIndex) = decPnt
630:
                    ReDim Preserve iChType(iChIndex)
640:
                    ' iChType holds dataType, which chooses 16-bit short reads for 0 and long
                    ' reads for any other value in the value loop.
                    iChType(iChIndex) = dataType
650:
                    ReDim Preserve iChNo(iChIndex)
660:
                    iChNo(iChIndex) = intCH_ID
670:
                    ReDim Preserve iLinScl(iChIndex)
680:
                    iLinScl(iChIndex) = linScl
690:
                    ReDim Preserve iMin(iChIndex)
700:
                    iMin(iChIndex) = min
710:
                    ReDim Preserve iMax(iChIndex)
720:
                    iMax(iChIndex) = max
730:
                    ReDim Preserve iLogMin(iChIndex)
740:
                    iLogMin(iChIndex) = logMin
750:
                    ReDim Preserve iLogMax(iChIndex)
760:
                    iLogMax(iChIndex) = logMax
770:
                    ReDim Preserve iyAxis(iChIndex)
780:
                    iyAxis(iChIndex) = yAxis
790:
                    ReDim Preserve strCHNAME(iChIndex)
800:
                    strCHNAME(iChIndex) = strCH_ID
810:
                    ReDim Preserve strCHTAG_1(iChIndex)
820:
                    ' Both tag arrays receive the same tag text, so the tag and tag comment of
                    ' each result are identical.
                    strCHTAG_1(iChIndex) = tag.Value
830:
                    ReDim Preserve strCHTAG_2(iChIndex)
840:
                    strCHTAG_2(iChIndex) = tag.Value
850:
                    ReDim Preserve strCHUNIT(iChIndex)
860:
                    strCHUNIT(iChIndex) = Unit.Value

870:
                    oChannelInfo = New cls_ListMeasurementChannelInfo
880:
                    oChannelInfo.iChannelIndex = chIndex
890:
                    oChannelInfo.iChannelNo = intCH_ID
900:
                    oChannelInfo.iChannelTyp = dataType

                    ' 26.11.2021 Nachkommastelle
910:
                    ' Stores the decimal scale factor rather than the place count, e.g. decPnt 2
                    ' gives 100; the value loop divides by 10 ^ iDec itself.
                    oChannelInfo.iDecPoint = 10 ^ decPnt
920:
                    oChannelInfo.ilinScale = linScl
930:
                    oChannelInfo.iScaleMin = min
940:
                    oChannelInfo.iScaleMax = max
950:
                    oChannelInfo.iLogMin = logMin
960:
                    oChannelInfo.iLogMax = logMax
970:
                    oChannelInfo.iyAxis = yAxis
980:
                    oChannelInfo.sChannelName = strCH_ID
990:
                    oChannelInfo.sChannelTAG = tag.Value
1000:
                    oChannelInfo.sChannelTAGComment = tag.Value
1010:
                    oChannelInfo.sChannelUnit = Unit.Value
1020:
                    lstMesurementChannelInfo.Add(oChannelInfo)
1030:
                Next
1040:
            End If
1050:
            ' Nur eingetragene Kanäle ausgeben 
            If Not IsNothing(sIncludeChannel) Then
1060:
                ' Liste löschen
                lstMesurementChannelInfo.Clear()

1070:
                iChIndex = -1
1080:
                Dim lstChannels = clsConvert.ConvArray2ListObject(sIncludeChannel)

1090:
                ' Walks the same index range as the all-channel pass, counting from 1 and
                ' subtracting 1 for the file index.
                For iChannelIndex = 1 To iMathChNum + iMeasChNum + iExtChNum
1100:
                    chIndex = iChannelIndex - 1
1110:
                    DllDXADVGetChannelInfo(lHandleFile, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
1120:
                    strCH_ID = DllDXFileAccess.fkt_StrFilter(chname.Value, sTextChars, True)
1130:
                    intCH_ID = Val(DllDXFileAccess.fkt_StrFilter(strCH_ID, "0123456789", True))
1140:
                    ' The lookup uses the channel number's string form, so number 12 is looked for
                    ' as "12".
                    If lstChannels.Contains(intCH_ID.ToString) Then
1150:
                        ' Only matching channels take a slot, so slots are packed: with channels
                        ' numbered 1 to 10 in file order and an include list of "3" and "7", slot
                        ' 0 holds channel 3 and slot 1 channel 7.
                        iChIndex = iChIndex + 1
1160:
                        ReDim Preserve strChIndex(iChIndex)
1170:
                        ReDim Preserve iDec(iChIndex)
1180:
                        ReDim Preserve iChType(iChIndex)
1190:
                        ReDim Preserve iChNo(iChIndex)
1200:
                        iChNo(iChIndex) = intCH_ID
1210:
                        strChIndex(iChIndex) = chIndex
1220:
                        iChType(iChIndex) = dataType
1230:
                        iDec(iChIndex) = decPnt
1240:
                        ReDim Preserve iLinScl(iChIndex)
1250:
                        iLinScl(iChIndex) = linScl
1260:
                        ReDim Preserve iMin(iChIndex)
1270:
                        iMin(iChIndex) = min
1280:
                        ReDim Preserve iMax(iChIndex)
1290:
                        iMax(iChIndex) = max
1300:
                        ReDim Preserve iLogMin(iChIndex)
1310:
                        iLogMin(iChIndex) = logMin
1320:
                        ReDim Preserve iLogMax(iChIndex)
1330:
                        iLogMax(iChIndex) = logMax
1340:
                        ReDim Preserve iyAxis(iChIndex)
1350:
                        iyAxis(iChIndex) = yAxis
1360:
                        ReDim Preserve strCHNAME(iChIndex)
1370:
                        strCHNAME(iChIndex) = strCH_ID
1380:
                        ReDim Preserve strCHTAG_1(iChIndex)
1390:
                        strCHTAG_1(iChIndex) = tag.Value
1400:
                        ReDim Preserve strCHTAG_2(iChIndex)
1410:
                        strCHTAG_2(iChIndex) = tag.Value
1420:
                        ReDim Preserve strCHUNIT(iChIndex)
1430:
                        strCHUNIT(iChIndex) = Unit.Value

1440:
                        oChannelInfo = New cls_ListMeasurementChannelInfo
1450:
                        oChannelInfo.iChannelIndex = chIndex
1460:
                        oChannelInfo.iChannelNo = intCH_ID
1470:
                        oChannelInfo.iChannelTyp = dataType

                        ' 26.11.2021 Nachkommastelle
1480:
                        oChannelInfo.iDecPoint = 10 ^ decPnt
1490:
                        oChannelInfo.ilinScale = linScl
1500:
                        oChannelInfo.iScaleMin = min
1510:
                        oChannelInfo.iScaleMax = max
1520:
                        oChannelInfo.iLogMin = logMin
1530:
                        oChannelInfo.iLogMax = logMax
1540:
                        oChannelInfo.iyAxis = yAxis
1550:
                        oChannelInfo.sChannelName = strCH_ID
1560:
                        oChannelInfo.sChannelTAG = tag.Value
1570:
                        oChannelInfo.sChannelTAGComment = tag.Value
1580:
                        oChannelInfo.sChannelUnit = Unit.Value
1590:
                        lstMesurementChannelInfo.Add(oChannelInfo)
1600:
                    End If
1610:
                Next
1620:
            End If
            ' Eingetragene Kanäle werden nicht ausgegeben
1630:
            If Not IsNothing(sExcludeChannel) Then
1640:
                ' Liste löschen
                lstMesurementChannelInfo.Clear()

1650:
                iChIndex = -1
1660:
                Dim lstChannels = clsConvert.ConvArray2ListObject(sExcludeChannel)

1670:
                For iChannelIndex = 1 To iMathChNum + iMeasChNum + iExtChNum
1680:
                    chIndex = iChannelIndex - 1
1690:
                    DllDXADVGetChannelInfo(lHandleFile, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
1700:
                    strCH_ID = DllDXFileAccess.fkt_StrFilter(chname.Value, sTextChars, True)
1710:
                    intCH_ID = Val(DllDXFileAccess.fkt_StrFilter(strCH_ID, "0123456789", True))
1720:
                    ' Here a channel takes a slot only when its number is absent from the list,
                    ' e.g. excluding "3" from channels 1 to 4 leaves slots for 1, 2 and 4.
                    If lstChannels.Contains(intCH_ID.ToString) = False Then
1730:
                        iChIndex = iChIndex + 1
1740:
                        ReDim Preserve strChIndex(iChIndex)
1750:
                        ReDim Preserve iDec(iChIndex)
1760:
                        ReDim Preserve iChType(iChIndex)
1770:
                        ReDim Preserve iChNo(iChIndex)
1780:
                        iChNo(iChIndex) = intCH_ID
1790:
                        strChIndex(iChIndex) = chIndex
1800:
                        iChType(iChIndex) = dataType
1810:
                        iDec(iChIndex) = decPnt
1820:
                        ReDim Preserve iLinScl(iChIndex)
1830:
                        iLinScl(iChIndex) = linScl
1840:
                        ReDim Preserve iMin(iChIndex)
1850:
                        iMin(iChIndex) = min
1860:
                        ReDim Preserve iMax(iChIndex)
1870:
                        iMax(iChIndex) = max
1880:
                        ReDim Preserve iLogMin(iChIndex)
1890:
                        iLogMin(iChIndex) = logMin
1900:
                        ReDim Preserve iLogMax(iChIndex)
1910:
                        iLogMax(iChIndex) = logMax
1920:
                        ReDim Preserve iyAxis(iChIndex)
1930:
                        iyAxis(iChIndex) = yAxis
1940:
                        ReDim Preserve strCHNAME(iChIndex)
1950:
                        strCHNAME(iChIndex) = strCH_ID
1960:
                        ReDim Preserve strCHTAG_1(iChIndex)
1970:
                        strCHTAG_1(iChIndex) = tag.Value
1980:
                        ReDim Preserve strCHTAG_2(iChIndex)
1990:
                        strCHTAG_2(iChIndex) = tag.Value
2000:
                        ReDim Preserve strCHUNIT(iChIndex)
2010:
                        strCHUNIT(iChIndex) = Unit.Value

2020:
                        oChannelInfo = New cls_ListMeasurementChannelInfo
2030:
                        oChannelInfo.iChannelIndex = chIndex
2040:
                        oChannelInfo.iChannelNo = intCH_ID
2050:
                        oChannelInfo.iChannelTyp = dataType

                        ' 26.11.2021 Nachkommastelle
2060:
                        oChannelInfo.iDecPoint = 10 ^ decPnt
2070:
                        oChannelInfo.ilinScale = linScl
2080:
                        oChannelInfo.iScaleMin = min
2090:
                        oChannelInfo.iScaleMax = max
2100:
                        oChannelInfo.iLogMin = logMin
2110:
                        oChannelInfo.iLogMax = logMax
2120:
                        oChannelInfo.iyAxis = yAxis
2130:
                        oChannelInfo.sChannelName = strCH_ID
2140:
                        oChannelInfo.sChannelTAG = tag.Value
2150:
                        oChannelInfo.sChannelTAGComment = tag.Value
2160:
                        oChannelInfo.sChannelUnit = Unit.Value
2170:
                        lstMesurementChannelInfo.Add(oChannelInfo)
2180:
                    End If
2190:
                Next
2200:

            End If


2210:

2220:

2230:

2240:

2250:

2260:
            ' From here on the channel count means the selected channels, indexed like strChIndex,
            ' not the file's total.
            iChannelNum = iChIndex + 1

            ' Daten abfragen 
            ' Daten alloziieren 
            ' Value 
2270:
            ' Each buffer gets upper bound iDataNum, one slot more than the iDataNum samples read;
            ' the bulk reads below write from slot 0 onward.
            ReDim dblValueMin(iDataNum)
2280:
            ReDim dblValueMax(iDataNum)
2290:
2300:
2310:
            ReDim iData(iDataNum)
2320:
            ReDim iTimeInSec(iDataNum)
2330:
            ReDim iTimeInMSec(iDataNum)
2340:
            ' intData is declared outside this function and receives the long-typed channel data.
            ReDim intData(iDataNum)
2350:
            ReDim sDate(iDataNum)
2360:
            ReDim sTime(iDataNum)
2370:
            ReDim sTimeEasy(iDataNum)
2380:
            ReDim sTimeMsec(iDataNum)

2390:

2400:
            ReDim sDateTime(iDataNum)
2410:
2420:
            ReDim bAlarmStatus(iDataNum)

2430:
            Dim iSampleTime As Integer = iStartTime
2440:
            Dim iSampleMsec As Integer = iStartMsec

2450:
            ' Timestamps are taken once from the first selected channel and reused for every
            ' channel in the results.
            iFileChIndex = Val(strChIndex(0))

2460:
            iMinMax = 0
2470:
2480:
            For i = 0 To iDataNum - 1
2490:
                ' Reads a single sample at index i only to get its time; iSampleTime and
                ' iSampleMsec receive that sample's seconds and milliseconds.
                DllDXADVGetShortData(lHandleFile, iFileChIndex, i, iMinMax, 1, iData(0), iSampleTime, iSampleMsec)
2500:
                ' Hands the sample's seconds, milliseconds and timeChangeCnt to the conversion,
                ' which fills this sample's date and time strings and its seconds in iTimeInSec.
                ConvertRecorderTimeInSecToDateTime(iSampleTime, iSampleMsec, Nothing, 0, timeChangeCnt, sDate(i), sTime(i), sTimeEasy(i), sDateTime(i), sTimeMsec(i), iTimeInSec(i))
2510:
                iTimeInMSec(i) = iSampleMsec
2520:
            Next

2530:
2540:
2550:
2560:
2570:

2580:
            For j = 0 To iChannelNum - 1

2590:
                ' Converts the slot's stored file index back to a number for all reads of this
                ' channel.
                iFileChIndex = Val(strChIndex(j))
2600:
                iMinMax = 0
2610:
                ' Type 0 channels are read as shorts into iData and scaled by linScl; any other
                ' type is read as longs into intData and only divided by 10 ^ decimals.
                If iChType(j) = 0 Then
2620:
                    ' Reads all iDataNum samples of series 0, starting at sample 0, into iData
                    ' from slot 0.
                    DllDXADVGetShortData(lHandleFile, iFileChIndex, 0, iMinMax, iDataNum, iData(0), iStartTime, iStartMsec)
2630:
                    ' Types 4 and 5 hold the exponent times 1000, so raw 2000 with 1 decimal gives
                    ' 10^2 / 10 = 10.
                    If iLinScl(j) = 4 Or iLinScl(j) = 5 Then
2640:
                        For i = 0 To iDataNum - 1
2650:
                            dblValueMin(i) = (10 ^ (iData(i) / 1000)) / (10 ^ iDec(j))
2660:
                        Next i
2670:
                    ElseIf iLinScl(j) = 3 Then
2680:
                        ' Scaling type 3 maps the raw value's share of the span from min to max
                        ' onto the log decade range. For example, min 0, max 1000, 0 decimals, raw
                        ' 500, logMin 0, logMax 4 gives 10^(0.5*4) * 1 = 100; min -1000, max 1000,
                        ' 1 decimal, raw 0, logMin -3, logMax 1 gives 10^(0.5*4) * 0.001 = 0.1.
                        For i = 0 To iDataNum - 1
2690:
                            Dim logf1 = iMin(j) / (10 ^ iDec(j))
2700:
                            Dim logf2 = iMax(j) / (10 ^ iDec(j))
2710:
                            Dim logf3 = (iData(i) / (10 ^ iDec(j)) - logf1) / (logf2 - logf1)
2720:
                            dblValueMin(i) = (10 ^ (logf3 * (iLogMax(j) - iLogMin(j)))) * ((10 ^ iLogMin(j)))
2730:
                        Next i
2740:
                    Else
2750:
                        For i = 0 To iDataNum - 1
2760:
                            ' Linear case: raw 1234 with 2 decimals gives 12.34.
                            dblValueMin(i) = iData(i) / (10 ^ iDec(j))
2770:
                        Next i
2780:
                    End If
2790:
                Else
2800:
                    DllDXADVGetLongData(lHandleFile, iFileChIndex, 0, iMinMax, iDataNum, intData(0), iStartTime, iStartMsec)
2810:
                    For i = 0 To iDataNum - 1
2820:
                        dblValueMin(i) = intData(i) / (10 ^ iDec(j))
2830:
                    Next i
2840:
                End If
2850:
                ' With bTimeChange False a second series, selector 1, fills ValueMax using the
                ' same scaling rules as ValueMin.
                If bTimeChange = False Then
2860:
                    iMinMax = 1


2870:
                    If iChType(j) = 0 Then
2880:
                        DllDXADVGetShortData(lHandleFile, iFileChIndex, 0, iMinMax, iDataNum, iData(0), iStartTime, iStartMsec)
2890:
                        If iLinScl(j) = 4 Or iLinScl(j) = 5 Then
2900:
                            For i = 0 To iDataNum - 1
2910:
                                dblValueMax(i) = (10 ^ (iData(i) / 1000)) / (10 ^ iDec(j))
2920:
                            Next i
2930:
                        ElseIf iLinScl(j) = 3 Then
2940:
                            For i = 0 To iDataNum - 1
2950:
                                Dim logf1 = iMin(j) / (10 ^ iDec(j))
2960:
                                Dim logf2 = iMax(j) / (10 ^ iDec(j))
2970:
                                Dim logf3 = (iData(i) / (10 ^ iDec(j)) - logf1) / (logf2 - logf1)
2980:
                                dblValueMax(i) = (10 ^ (logf3 * (iLogMax(j) - iLogMin(j)))) * ((10 ^ iLogMin(j)))
2990:
                            Next i
3000:
                        Else
3010:
                            For i = 0 To iDataNum - 1
3020:
                                dblValueMax(i) = iData(i) / (10 ^ iDec(j))
3030:
                            Next i
3040:
                        End If
3050:
                    Else
3060:
                        DllDXADVGetLongData(lHandleFile, iFileChIndex, 0, iMinMax, iDataNum, intData(0), iStartTime, iStartMsec)
3070:
                        For i = 0 To iDataNum - 1
3080:
                            dblValueMax(i) = intData(i) / (10 ^ iDec(j))
3090:
                        Next i
3100:
                    End If
3110:
                Else
3120:
                    ' With bTimeChange True no second series is read, so each max equals its min.
                    For i = 0 To iDataNum - 1
3130:
                        dblValueMax(i) = dblValueMin(i)
3140:
                    Next i
3150:
                End If
3160:
                ' Alarm bytes for this channel replace those of the previous channel, one per
                ' sample.
                DllDXADVGetAlarmData(lHandleFile, iFileChIndex, 0, iDataNum, bAlarmStatus(0))
3170:
                For i = 0 To iDataNum - 1
3180:
                    Dim oData = New cls_ListMeasurementValues
3190:
                    ' In demo mode every fifth sample (indexes 0, 5, 10 and so on) has its values
                    ' and alarm cleared and its date and time strings set to DEMO, while sTimeMsec
                    ' and the seconds fields keep real values. The date arrays are changed in
                    ' place, so the caller's arrays show DEMO too.
                    If bDemoVersion = True And i Mod 5 = 0 Then
3200:
                        dblValueMin(i) = 0
3210:
                        dblValueMax(i) = 0
3220:
                        sDate(i) = "DEMO"
3230:
                        sDateTime(i) = "DEMO"
3240:
                        sTime(i) = "DEMO"
3250:
                        sTimeEasy(i) = "DEMO"
3260:
                        bAlarmStatus(i) = 0
3270:

                    End If
3280:

                    ' Each entry joins the per-sample times with slot j of the channel arrays, so
                    ' all its channel fields describe the same channel.
                    oData.AlarmStatus = bAlarmStatus(i)
3290:
                    oData.Channel = iChNo(j)
3300:
                    oData.ChannelIndex = iFileChIndex
3310:
                    oData.ValueMin = dblValueMin(i)
3320:
                    oData.ValueMax = dblValueMax(i)
3330:
                    oData.DecPoint = iDec(j)
3340:
                    oData.lTimeInSec = iTimeInSec(i)
3350:
                    oData.lTimeInMSec = iTimeInMSec(i)
3360:
                    oData.sDate = sDate(i)
3370:
                    oData.sDateTime = sDateTime(i)
3380:
                    ' dtDateTime is set only for real samples; Date.Parse uses the current
                    ' culture, and a string it cannot parse throws, which ends the read with the
                    ' entries added so far.
                    If sDateTime(i) <> "DEMO" Then oData.dtDateTime = Date.Parse(sDateTime(i))
3390:
                    oData.sTime = sTime(i)
3400:
                    oData.sTimeEasy = sTimeEasy(i)
3410:
                    oData.sTimeMsec = sTimeMsec(i)
3420:
                    oData.MeasurementIndex = i
3430:
                    oData.sChannelName = strCHNAME(j)
3440:
                    oData.sChannelTAG = strCHTAG_1(j)
3450:
                    oData.sChannelTAGComment = strCHTAG_2(j)
3460:
                    oData.sChannelUnit = strCHUNIT(j)
3470:

                    lstMeasurementValues.Add(oData)
3480:
                Next i
3490:
            Next j

3500:
3510:
3520:
        Catch ex As Exception
3530:
            ' Err.Erl returns the last numeric line label passed, which the labels through the
            ' body supply, so the log names the section that failed.
            sb.Append("Error line: " & Err.Erl).AppendLine()
3540:
            sb.Append(ex.ToString).AppendLine()
3550:
            ' After logging, execution falls through and returns whatever entries were added
            ' before the error, possibly none.
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
3560:
        End Try
        ' Closed after the Try, so a file opened here is also closed after a logged error.
        If lhandle = 0 Then
            DllDXADVCloseFile(lHandleFile)
        End If
3570:
        ' The list is created at the start and never reassigned, so an empty list, not Nothing,
        ' comes back when nothing was read.
        Return lstMeasurementValues
    End Function

End Module
