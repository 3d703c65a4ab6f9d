' Fills the caller's arrays with one block of recorder samples per channel from a DXADV file,
' using the DllDXADV native reads. DXADVGetMeasData opens the file itself when it is given a zero
' handle. It reads each channel's minimum series, its maximum series unless the file is an event
' file, and its alarm bytes. It then builds per-sample date and time strings and passes the sample
' values through AddDecimal with each channel's decimal count. The module-level intData buffer is
' reused for the long-data reads, and any exception is logged with the last line label passed.
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

Partial Module DllDXADVFileAccess

#Region "Variables"

    ''' <summary>
    ''' Target of the long-type channel reads; it is resized to iValidNum + 1 on each call and
    ''' overwritten for every long channel read.
    ''' </summary>
    Private intData() As Integer

#End Region


#Region "Functions"

    ''' <summary>
    ''' Row 0 of dDatamin and dDatamax receives each channel's number and rows 1 to iValidNum
    ''' receive its samples, so both arrays must already be that large. sTime(0), sTimeMsec(0) and
    ''' sTimeEasy(0) are read as inputs before they are overwritten with the per-sample times.
    ''' </summary>
    Friend Sub DXADVGetMeasData(ByVal lhandle As Long, ByVal sFileName As String,
                                ByRef sChIndex() As String, ByRef iValidNum As Integer,
                                ByRef iDecPoint() As Integer, ByRef sDate() As String,
                                ByRef sTime() As String,
                                ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double,
                                ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer,
                                Optional ByRef bEventFile As Boolean = False)

10:
        Dim sb As New StringBuilder
        'read and write to .log file
20:
        sb.Append("DllDXADVFileAccess.DXADVGetMeasData").AppendLine()
30:
        sb.Append(sFileName).AppendLine()

40:

        Dim intI As Integer
        Dim intJ As Integer
        Dim lDiffMsec As Long
        Dim lStartTime As Long
        Dim loc_hnd As Integer
        Dim loc_vReadOffset As Integer
        Dim loc_vStartTime As Integer
        Dim loc_vStartmsec As Integer
        Dim loc_vminmax As Integer
        Dim loc_CH_MAX As Short
        Dim loc_CH_IDX As Integer
        Dim loc_vDataCheck As Integer
        Dim loc_vDataNum As Integer
        Dim loc_sData As Short() 'For ANALOG + DISPLAY
        Dim loc_vData As Integer()
        Dim loc_vDataLinScl As Integer()
        Dim loc_vDataLinSclFlag As Integer()
        Dim loc_vDataTmp As Integer()
        Dim loc_vControllErrorCode As Integer
        Dim loc_bDataAlarmStatus As Byte()
        Dim dTimeConv As Date
        Dim lCount As Integer

        Try
50:
60:
70:
            Dim sStartTimeEasy As String = ""
80:
90:
            ' These are read now because the timestamp loop below overwrites index 0 of the same
            ' arrays.
            sStartTimeEasy = sTimeEasy(0)
100:
            ' This is the step between fallback timestamps; with "." as separator, "0.500" loses
            ' the separator and becomes 500.
            lDiffMsec = CLng(sTimeMsec(0).Replace(gl_sDecSeparator, ""))
110:
            lStartTime = CLng(sTime(0))
120:
130:
140:
            intJ = 9
150:
160:
170:
180:
190:
200:
210:
            ' Channels run from index 1 to UBound - 1, so with an upper bound of 5 in sChIndex,
            ' channels 1 to 4 are read and the last slot is not.
            loc_CH_MAX = UBound(sChIndex) - 1
220:
            loc_vDataNum = iValidNum
230:
240:
            ' Each buffer holds iValidNum + 1 elements, and the native reads are handed element 0
            ' with a count of iValidNum.
            ReDim loc_vDataLinScl(0 To iValidNum)
250:
260:
            ReDim loc_vDataLinSclFlag(0 To iValidNum)
270:
280:
            ReDim loc_sData(0 To iValidNum)
290:
            ReDim intData(0 To iValidNum)
300:
310:
            ReDim loc_vData(0 To iValidNum)
320:
330:
            ReDim loc_vDataTmp(0 To iValidNum)
340:
350:
360:
            ReDim loc_bDataAlarmStatus(0 To iValidNum)
370:
            ' CInt throws OverflowException for a handle outside Integer range, and that lands in
            ' the Catch.
            loc_hnd = CInt(lhandle)
380:
            ' A zero handle means this call owns the file: it is opened here and closed after the
            ' Try.
            If lhandle = 0 Then
                loc_vControllErrorCode = DllDXADVOpenReadFile(sFileName, loc_hnd)
                If loc_vControllErrorCode <> 0 Then Throw New IO.IOException("DllDXADVOpenReadFile cannot read " & sFileName)
            End If
390:
            ' A nonzero return aborts the read; the timeChangeCnt passed here is also passed to
            ' the time conversion below.
            loc_vControllErrorCode = DllDXADVGetCnctInfo(loc_hnd, serialNo.Value, startDataNo, endDataNo, loc_vStartTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            If loc_vControllErrorCode <> 0 Then Throw New IO.IOException("DllDXADVGetCnctInfo cannot read " & sFileName)
400:
            loc_vDataCheck = iValidNum
410:
            ' Recorder channel offsets are zero-based, so array column loc_CH_IDX maps to offset
            ' loc_CH_IDX - 1.
            For loc_CH_IDX = 1 To loc_CH_MAX Step +1
420:
                loc_vReadOffset = loc_CH_IDX - 1
430:
                'Get Min Value
                loc_vminmax = 0
440:
                If lChannelDataType(loc_CH_IDX) = 0 Then 'ANALOG OR DISPLAY
450:
                    loc_vControllErrorCode = DllDXADVGetShortData(loc_hnd, loc_vReadOffset, 0, loc_vminmax, iValidNum, loc_sData(0), loc_vStartTime, loc_vStartmsec)
460:
                    ' Scale flags 4 and 5 hold exponents in thousandths, so a raw 2000 becomes 10
                    ' ^ 2 = 100 and -1000 becomes 0.1.
                    If lArrayLinearScaleFlag(loc_CH_IDX) = 4 Or lArrayLinearScaleFlag(loc_CH_IDX) = 5 Then
470:
                        For intI = 0 To iValidNum - 1 Step 1
480:
                            dDatamin(intI + 1, loc_CH_IDX) = 10 ^ (loc_sData(intI) / 1000)
490:
                        Next intI
500:
                    Else
510:
                        For intI = 0 To iValidNum - 1 Step +1
520:
                            dDatamin(intI + 1, loc_CH_IDX) = loc_sData(intI)
530:
                        Next intI
540:
                    End If
550:
                Else
560:
                    ' Channels of any type other than 0 are read as 32-bit values into the shared
                    ' intData buffer, with no log scaling.
                    loc_vControllErrorCode = DllDXADVGetLongData(loc_hnd, loc_vReadOffset, 0, loc_vminmax, iValidNum, intData(0), loc_vStartTime, loc_vStartmsec)
570:
                    For intI = 0 To iValidNum - 1 Step +1
580:
                        dDatamin(intI + 1, loc_CH_IDX) = intData(intI)
590:
                    Next intI
600:
                End If
610:
                ' Event files get only the minimum series, so rows 1 onward of dDatamax are left
                ' as passed in.
                If Not bEventFile Then
421:
                    'Get Max Value
620:
                    loc_vminmax = 1
630:
                    If lChannelDataType(loc_CH_IDX) = 0 Then 'ANALOG OR DISPLAY
640:
                        loc_vControllErrorCode = DllDXADVGetShortData(loc_hnd, loc_vReadOffset, 0, loc_vminmax, iValidNum, loc_sData(0), loc_vStartTime, loc_vStartmsec)
650:
                        If lArrayLinearScaleFlag(loc_CH_IDX) = 4 Or lArrayLinearScaleFlag(loc_CH_IDX) = 5 Then
660:
                            For intI = 0 To iValidNum - 1 Step 1
670:
                                dDatamax(intI + 1, loc_CH_IDX) = 10 ^ (loc_sData(intI) / 1000)
680:
                            Next intI
690:
                        Else
700:
                            For intI = 0 To iValidNum - 1 Step +1
710:
                                dDatamax(intI + 1, loc_CH_IDX) = loc_sData(intI)
720:
                            Next intI
730:
                        End If
740:
                    Else
750:
                        loc_vControllErrorCode = DllDXADVGetLongData(loc_hnd, loc_vReadOffset, 0, loc_vminmax, iValidNum, intData(0), loc_vStartTime, loc_vStartmsec)
760:
                        For intI = 0 To iValidNum - 1 Step +1
770:
                            dDatamax(intI + 1, loc_CH_IDX) = intData(intI)
780:
                        Next intI
790:
                    End If
800:
                End If
810:
                'Get Alarms
                loc_vControllErrorCode = DllDXADVGetAlarmData(loc_hnd, loc_vReadOffset, 0, iValidNum, loc_bDataAlarmStatus(0))
820:
                For intI = 0 To iValidNum - 1
830:
                    ' Each alarm byte is stored as its decimal text, so 3 becomes "3".
                    sDataAlarmStatus(intI + 1, loc_CH_IDX) = loc_bDataAlarmStatus(intI)
840:
                Next intI
850:
                ' Row 0 carries the channel number parsed with Val: text "12" gives 12, and
                ' non-numeric text gives 0.
                dDatamin(0, loc_CH_IDX) = Val(sChIndex(loc_CH_IDX))
860:
                dDatamax(0, loc_CH_IDX) = Val(sChIndex(loc_CH_IDX))
870:
            Next loc_CH_IDX

880:

            ' This offset comes from the channel number text, not its position, and only the
            ' timestamps of these one-sample reads are kept, their seconds in loc_vData.
            loc_vReadOffset = CInt(Val(sChIndex(1)))
890:
            loc_vminmax = 0
900:
910:
            For intI = 0 To iValidNum - 1 Step 1
920:
                ' Each pass reads a single sample at position intI only to get its time; the value
                ' left in loc_sData is not used.
                loc_vControllErrorCode = DllDXADVGetShortData(loc_hnd, loc_vReadOffset, intI, loc_vminmax, 1, loc_sData(0), loc_vStartTime, loc_vStartmsec)
                loc_vData(intI) = loc_vStartTime
930:
                ' Writes the date, time, short time and millisecond strings of sample intI
                ' straight into the caller's arrays.
                ConvertRecorderTimeInSecToDateTime(loc_vStartTime, loc_vStartmsec, dTimeConv, 0, timeChangeCnt, _
                    sDate(intI), sTime(intI), sTimeEasy(intI), "", sTimeMsec(intI), 0)
940:
            Next intI

950:


            ' Only when the recorder gives the first and the last sample the same second (or its
            ' reads failed) are the times stepped from the caller's start instead.
            If loc_vData(0) = loc_vData(iValidNum - 1) Then

960:

                ' Puts the caller's saved start back at index 0, replacing the recorder time
                ' written above.
                DllDXFileAccess.fkt_MsecToTime(lStartTime, sStartTimeEasy, _
                        sDate(0), sTime(0), sTimeEasy(0), sTimeMsec(0), "")

970:

                ' This loop writes up to index iValidNum - 1, one entry per sample.
                For intJ = 1 To iValidNum - 1
980:
                    ' Each later sample adds lDiffMsec to the previous one, so a start of 1000 and
                    ' a step of 500 give 1500, 2000 and so on.
                    lStartTime = lStartTime + lDiffMsec
990:
                    DllDXFileAccess.fkt_MsecToTime(lStartTime, sStartTimeEasy, sDate(intJ), _
                                sTime(intJ), sTimeEasy(intJ), sTimeMsec(intJ), "")

1000:
                Next intJ

1010:

            End If

1020:
            loc_vDataCheck = iValidNum
1030:
            For lCount = 0 To loc_vDataCheck - 1

1040:

                For loc_CH_IDX = 1 To loc_CH_MAX
1050:
                    ' Row 0 is skipped because it holds the channel number, not a sample.
                    dDatamin(lCount + 1, loc_CH_IDX) = AddDecimal(dDatamin(lCount + 1, loc_CH_IDX), iDecPoint(loc_CH_IDX))
1060:
                    If Not bEventFile Then
1070:
                        ' Max values are adjusted only when they were read above.
                        dDatamax(lCount + 1, loc_CH_IDX) = AddDecimal(dDatamax(lCount + 1, loc_CH_IDX), iDecPoint(loc_CH_IDX))
1080:
                    End If

1090:
                Next

1100:

            Next lCount

1110:
1120:

            'function successful
1130:
        Catch ex As Exception

1140:
            ' Err.Erl gives the last numeric label passed before the failure, for example 810 for
            ' an error in the alarm read.
            sb.Append("Error line: " & Err.Erl).AppendLine()
1150:
            sb.Append(ex.ToString).AppendLine()
1160:
            ' The buffer carries the method name, file name, label and exception text into a
            ' single error entry.
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1170:
        End Try
        ' Closed after the Try, so a file opened here is also closed after a logged error.
        If lhandle = 0 Then
            ' Only the handle this call opened is closed; a handle passed in stays open for the
            ' caller.
            DllDXADVCloseFile(loc_hnd)
        End If
    End Sub

#End Region


End Module
