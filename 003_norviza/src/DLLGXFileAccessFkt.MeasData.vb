' Reads the sample values, alarm codes, status codes and per-sample timestamps of the selected
' channels from a GX file into arrays the caller supplies. A handle of 0 makes the sub open the
' file itself. It then queries the common and connection info to learn the file type, scan
' interval and start time. Channels are taken from sChIndex starting at index 1 until an entry is
' Nothing or -1, and each one is read with the reader that matches its data type. In dDatamin and
' dDatamax, row 0 holds the channel index and rows 1 to iValidNum hold the samples. The timestamps
' are built afterwards by stepping from the start time by the scan interval, any exception is
' written to the event log together with the label from Err.Erl, and a file opened here is closed
' at the end.
Option Strict Off
Option Explicit On
Imports System
Imports System.IO
Imports System.Math
Imports System.Text

Partial Module DLLGXFileAccessFkt

    ''' <summary>
    ''' Reads from a GX File all important data for further processing (e.g. import to a LD database)
    ''' </summary>
    ''' <param name="lhandle">Handle einer geöffneten GX-Datei, 0 = Datei wird hier geöffnet und geschlossen</param>
    ''' <param name="sFileName">Realname GX-File</param>
    ''' <param name="sChIndex">channel index</param>
    Friend Sub GXGetMeasData(ByVal lhandle As Integer, ByVal sFileName As String, _
                             ByRef sChIndex() As String, ByRef iValidNum As Integer, _
                             ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, _
                             ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, _
                             ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, _
                             ByRef lArrayLinearScaleFlag() As Integer, _
                             Optional ByRef bEventFile As Boolean = True)
10:     Dim logDBs As New System.Text.StringBuilder

20:     logDBs.Append("DLLGXFileAccessFkt.GXGetMeasData").AppendLine()
30:     logDBs.Append(sFileName).AppendLine()

40:     Dim lhandleOPENED As Integer = 0
        ' Receives the millisecond part of the start time from DllGXFAGetConnectInfo and becomes
        ' the milliseconds of the first timestamp. Seconds and milliseconds are joined into one
        ' number, stepped and split again: with start second 1000, 250 ms and a scan interval of
        ' 500, lseektemp holds 1000250, 1000750, 1001250, which split back into (1000, 250),
        ' (1000, 750) and (1001, 250). The "000" format keeps the milliseconds at three digits, so
        ' removing the last three characters always yields the seconds.
        Dim iStartTimeMsec As Integer
50:     Try
60:
70:
80:
90:         Dim sTimeEasyDB As String = sTimeEasy(0)

100:        Dim lTimeMsec As Long = Val(Replace(sTimeMsec(0), gl_sDecSeparator, "")) ' Zeit des ersten Wertes in Millisekunden
110:        Dim lTime As Long = Val(sTime(0))
120:        Dim iloop As Integer = 9
130:        Dim iteration As Integer = 9
140:
150:
160:
170:
180:
440:        lhandleOPENED = lhandle
450:        If lhandle = 0 Then
                ' Only a handle of 0 causes the file to be opened here. lhandleOPENED then holds
                ' the new handle, and the matching check after the Try closes it, so a handle
                ' passed in by the caller stays open and remains the caller's to close. The common
                ' info call fills the shared DLLGXFileAccess fields, and scanInterval from it is
                ' later used as the millisecond step between samples.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhandleOPENED)
            End If

            ' Readout the data
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lhandleOPENED, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, _
                                          DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, _
                                          DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, _
                                          DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)
190:        Dim lTimeSec As Long = 0
200:        Dim lTimeMsec_iLoop As Long = 0
210:
220:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(lhandleOPENED, DLLGXFileAccess.fileSerial, DLLGXFileAccess.fileType, _
                                          DLLGXFileAccess.guid(0), DLLGXFileAccess.fileguid(0), DLLGXFileAccess.hardwareID, _
                                          DLLGXFileAccess.timeChangeFlag, DLLGXFileAccess.startSerial, DLLGXFileAccess.endSerial, _
                                          DLLGXFileAccess.startTimeSec, iStartTimeMsec, DLLGXFileAccess.endTimeSec, _
                                          DLLGXFileAccess.endTimeMsec, DLLGXFileAccess.startFactor, DLLGXFileAccess.endFactor)

            ' Set from iValidNum and passed as the count to every Ex reader, which always starts
            ' at data index 0. Arrays declared with (iValues) have iValues + 1 elements, running
            ' from 0 to iValues.
            Dim iValues As Integer 'iValues : Anzahl der selektierten Werte des Channels 

230:        Select Case DLLGXFileAccess.fileType
                ' A display file stores a min/max pair per sample, so it takes the pair branch
                ' below.
                Case DLLGXFileAccess.DLLGXFA_FTYPE_Display
                    ' bEventFile is ByRef, so the detected type is also returned to the caller.
                    ' For any other file type the value passed in, True by default, is kept.
                    bEventFile = False
240:
                ' An event file stores a single value per sample, which is written to both
                ' dDatamin and dDatamax. In the other branch, sample iteration 2 uses offset 4:
                ' element 4 becomes the min and element 5 the max. Short and Long values are
                ' divided by 10 ^ iDecPoint, so a raw 1234 with iDecPoint 2 gives 12.34. Bool
                ' values are not scaled.
                Case DLLGXFileAccess.DLLGXFA_FTYPE_Event
                    ' Every later read passes this flag on to the Ex readers, so the same reader
                    ' call can return single values or pairs depending on it.
                    bEventFile = True
250:
            End Select

260:        lTimeMsec = DLLGXFileAccess.scanInterval
270:        lTimeSec = DLLGXFileAccess.startTimeSec.low
280:        lTimeMsec_iLoop = iStartTimeMsec

290:        Dim iMaxNumChannels As Short = UBound(sChIndex) - 1

300:        iValues = iValidNum
310:
320:        Dim iMessPerHead(iValues) As Integer
330:
340:        Dim iProcessMode(iValues) As Integer
350:
360:        Dim iHantHeltype(iValues) As Short
370:        Dim lseektemp(iValidNum) As Long
380:        Dim lseekTEMPEASY(iValidNum) As Long
390:        ReDim lseektemp(iValues)
400:        Dim lseekTEMP2(iValues) As Long
410:
420:        Dim byteAlarmState(iValues) As Byte
430:        Dim iMeasHead(iValues) As Integer
460:
470:
480:
490:
500:        For iloop = 1 To iMaxNumChannels
510:            If IsNothing(sChIndex(iloop)) OrElse sChIndex(iloop) = -1 Then
                    'Gespeicherte Kanäle ist erreicht die Schleife wird verlassen
520:                Exit For
                End If

                ' mit GX Datei Zugriff 
540:            DLLGXFileAccess.chIdxInFile = CInt(sChIndex(iloop))
550:            If bEventFile Then
560:                If lChannelDataType(iloop) = DLLGXFileAccess.DLLGXFA_DATATYPE_Bool Then
                        ' Bool-Data Typ
570:                    Dim arrBoolValues As Array = DllGXFAGetBoolDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, _
                                                      iValues, DLLGXFileAccess.realNum, bEventFile)
580:                    For iteration = 0 To iValidNum - 1
590:                        dDatamin(iteration + 1, iloop) = Convert.ToInt32(arrBoolValues(iteration))
600:                        dDatamax(iteration + 1, iloop) = dDatamin(iteration + 1, iloop)
610:
                        Next
620:
                    ElseIf lChannelDataType(iloop) = DLLGXFileAccess.DLLGXFA_DATATYPE_Short Then
                        ' Short-Data Typ
630:                    Dim arrShortValues As Array = DllGXFAGetShortDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, _
                                                      iValues, DLLGXFileAccess.realNum, bEventFile)
640:                    For iteration = 0 To iValidNum - 1
650:                        dDatamin(iteration + 1, iloop) = Convert.ToInt32(arrShortValues(iteration)) / (10 ^ iDecPoint(iloop))
660:                        dDatamax(iteration + 1, iloop) = dDatamin(iteration + 1, iloop)
670:
                        Next
680:
                    Else
                        ' Standard Long-Data Typ
690:                    Dim arrLongValues As Array = DllGXFAGetLongDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, _
                                                      iValues, DLLGXFileAccess.realNum, bEventFile)
700:                    For iteration = 0 To iValidNum - 1
710:                        dDatamin(iteration + 1, iloop) = Convert.ToInt32(arrLongValues(iteration)) / (10 ^ iDecPoint(iloop))
720:                        dDatamax(iteration + 1, iloop) = dDatamin(iteration + 1, iloop)
730:
                        Next
740:
                    End If
750:

                Else

                    ' Doppelte Daten sind bei Dauer-, Online- und Remote-Files vorhanden.
760:                Dim iDoubleValueOffset As Integer = 0
770:                If lChannelDataType(iloop) = DLLGXFileAccess.DLLGXFA_DATATYPE_Bool Then
780:                    Dim arrBoolValues As Array = DllGXFAGetBoolDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, _
                                                      iValues, DLLGXFileAccess.realNum, bEventFile)
790:                    For iteration = 0 To iValidNum - 1
800:                        iDoubleValueOffset = iteration * 2
810:                        dDatamin(iteration + 1, iloop) = Convert.ToInt32(arrBoolValues(iDoubleValueOffset))
820:                        dDatamax(iteration + 1, iloop) = Convert.ToInt32(arrBoolValues(iDoubleValueOffset + 1))
830:
                        Next
840:

                    ElseIf lChannelDataType(iloop) = DLLGXFileAccess.DLLGXFA_DATATYPE_Short Then
850:                    Dim arrShortValues As Array = DllGXFAGetShortDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, _
                                                      iValues, DLLGXFileAccess.realNum, bEventFile)
860:                    For iteration = 0 To iValidNum - 1
870:                        iDoubleValueOffset = iteration * 2
880:                        dDatamin(iteration + 1, iloop) = Convert.ToInt32(arrShortValues(iDoubleValueOffset)) / (10 ^ iDecPoint(iloop))
890:                        dDatamax(iteration + 1, iloop) = Convert.ToInt32(arrShortValues(iDoubleValueOffset + 1)) / (10 ^ iDecPoint(iloop))
900:
                        Next
910:

                    Else
920:                    Dim arrLongValues As Array = DllGXFAGetLongDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, _
                                                      iValues, DLLGXFileAccess.realNum, bEventFile)
930:                    For iteration = 0 To iValidNum - 1
940:                        iDoubleValueOffset = iteration * 2
950:                        dDatamin(iteration + 1, iloop) = Convert.ToInt32(arrLongValues(iDoubleValueOffset)) / (10 ^ iDecPoint(iloop))
960:                        dDatamax(iteration + 1, iloop) = Convert.ToInt32(arrLongValues(iDoubleValueOffset + 1)) / (10 ^ iDecPoint(iloop))
970:
                        Next
980:
                    End If
990:
                End If
1000:
1010:           Dim arrAlarmValues As Array = DllGXFAGetAlarmDataEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, iValues, DLLGXFileAccess.realNum, bEventFile) 'Alle Codes(Status) lesen

1020:           For iteration = 0 To iValidNum - 1
1030:               sDataAlarmStatus(iteration + 1, iloop) = Convert.ToString(arrAlarmValues(iteration))
1040:

                Next
1050:

                ' Alarm codes are stored as strings at rows 1 to iValidNum of sDataAlarmStatus.
                ' Status codes go to iMeasHead at indices 0 to iValidNum - 1, and each channel
                ' overwrites them, so after the loop they hold the last channel read. Row 0 of
                ' dDatamin and dDatamax is then set to the channel index via Val, which lets the
                ' caller tell which column belongs to which channel.
                Dim arrStatusValues As Array
1060:           arrStatusValues = DllGXFAGetStatusEx(lhandleOPENED, DLLGXFileAccess.chIdxInFile, 0, iValues, _
                                                      DLLGXFileAccess.realNum, bEventFile)

1070:           For iteration = 0 To iValidNum - 1
1080:               iMeasHead(iteration) = Convert.ToInt32(arrStatusValues(iteration))
1090:

                Next

1100:           dDatamin(0, iloop) = Val(sChIndex(iloop))

1110:           dDatamax(0, iloop) = Val(sChIndex(iloop))


1120:
            Next
1160:
1170:
            '       Interpolation der Zeitdaten:
1180:       lseektemp(0) = CLng(lTimeSec.ToString & lTimeMsec_iLoop.ToString("000"))
1200:       Dim lTimeSec_iLoop As Long = lTimeSec
1210:       lTime = lTimeMsec_iLoop
1220:       Dim localTimes As DateTime = DllMXFileAccess.DisplayTimeMX(CInt(lTimeSec_iLoop), CInt(lTime), "", "", "", "", "")
1230:       sDate(0) = localTimes.ToShortDateString
1240:       sTimeEasy(0) = localTimes.ToLongTimeString
1250:       sTimeMsec(0) = lTime.ToString("000")
1260:       sTime(0) = sTimeEasy(0) & "." & sTimeMsec(0)

1270:       For iloop = 1 To iValidNum - 1
1280:           lseektemp(iloop) = lseektemp(iloop - 1) + lTimeMsec
1290:           lTimeSec_iLoop = CLng(Left(lseektemp(iloop).ToString, lseektemp(iloop).ToString.Length - 3))
1300:           lTime = CLng(Right(lseektemp(iloop).ToString, 3))
1310:           localTimes = DllMXFileAccess.DisplayTimeMX(CInt(lTimeSec_iLoop), CInt(lTime), "", "", "", "", "")
1320:           sDate(iloop) = localTimes.ToShortDateString
1330:           sTimeEasy(iloop) = localTimes.ToLongTimeString
1340:           sTimeMsec(iloop) = lTime.ToString("000")
1350:           sTime(iloop) = sTimeEasy(iloop).ToString & "." & lTime.ToString("000")
1370:
            Next
1380:

        Catch ex1 As Exception
1390:       logDBs.Append("Error line: " & Err.Erl).AppendLine()
1400:       logDBs.Append(ex1.ToString).AppendLine()
1410:       clsLog.Eventlog(logDBs, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1420:
        End Try
1430:   If lhandle = 0 Then
            ' Runs after the Try, so a file opened here is closed even after an exception has been
            ' logged. A handle supplied by the caller is not touched.
            DLLGXFileAccess.DllGXFACloseFile(lhandleOPENED)
        End If
    End Sub

End Module
