' Reads identification, start time, group names and batch data from a GX recorder file through the
' DLLGXFileAccess calls and returns them as named text tokens, and separately reads one alarm
' record into caller variables. Both routines use the handle passed in or, when it is 0, open the
' file by name and close it again before returning. Values travel through module-level ti_ fields
' and the shared DLLGXFileAccess fields, so each call overwrites what the previous one left.
' Failures go to the event log together with the numeric line label from Err.Erl, e.g. 140 for the
' connect-info call.
Imports System.Text

Partial Module DLLGXFileAccessFkt

#Region "Get File Information GX Recorder"
    ''' <summary>
    ''' Read File or open GX File
    ''' </summary>
    ''' <history>
    ''' 	31.03.2009	created
    ''' </history>
    Friend Function GXGetFileElements(ByVal lhandle As Integer, ByVal sFileName As String) As Array

        ' Opens File
        Dim lhGX_Direct As Integer
        ' Filled by DllDXADVtoDateTime from the low part of startTimeSec, then formatted with two
        ' digits each. The year is cut to its last two digits and widened again with a pivot at
        ' 70. A start in 2009 gives "09" and then "2009", while "75" becomes "1975", so ti_YYYY
        ' only covers 1970 to 2069.
        Dim lYear As Integer, lMonth As Integer, lDay As Integer, lHour As Integer, lMinute As Integer, lSecond As Integer
        'Batch information
        Dim sBatchActive As String, sBatchName As String, sBatchNo As String
        ' The lot number from GXGetBatchInfo is used only when the batch is active. It becomes
        ' ti_L through Str and Trim, which removes the leading space Str puts before non-negative
        ' numbers, and also the zero-padded forms ti_LL, ti_LLL and ti_LLLL, so lot 7 gives "7",
        ' "07", "007" and "0007". When the batch is inactive the padded tokens are set to zeros
        ' rather than left empty.
        Dim lLotNo As Integer
        ' Batch client, order and comment go into ti_C1, ti_C2 and ti_C3 unfiltered, unlike the
        ' batch name, which passes through fkt_StrFilter with the same character set as the file
        ' header.
        Dim sBatchClient As String, sBatchOrder As String, sBatchComment As String
        ' The eighteen free text values are handed to GXGetBatchInfo along with the batch fields;
        ' none of them is placed in the returned array.
        Dim sText1 As String, sText2 As String, sText3 As String, sText4 As String, sText5 As String, sText6 As String
        ' Apart from the batch tokens, the identity tokens come from the connect and common info:
        ' ti_F is the trimmed, filtered file header, ti_R the mode code filtered with sTextChars,
        ' ti_C the file serial and ti_S the trimmed, filtered hardware ID.
        Dim sText7 As String, sText8 As String, sText9 As String, sText10 As String, sText11 As String, sText12 As String
        ' GXGetFileElements returns 56 name/value rows in a fixed order: 19 rows for the identity,
        ' batch and time tokens, then 36 group rows, then ti_R last. If an exception occurs, the
        ' array holds only an empty ti_O row and the ti_B row.
        Dim sText13 As String, sText14 As String, sText15 As String, sText16 As String, sText17 As String, sText18 As String
        'Declaration of Constants and Collection
        Dim sb As StringBuilder
10:     sb = New StringBuilder
20:     sb.Append("DLLGXFileAccessFkt.GXGetFileElements").AppendLine()
30:     sb.Append(sFileName).AppendLine()
40:     'Get file information for import GX -----------------------------------------
60:
70:
80:
90:
50:     Try
            'Open GX file
            'GX_Direct_FileAccess.dll Function aufrufen, um alle Werte von ti_ festzustellen
100:        Call DllDXFileAccess.sub_clearFormatTags()
110:        lhGX_Direct = lhandle
120:        If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhGX_Direct)
130:        'Get file header parameter
140:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(lhGX_Direct, _
            DLLGXFileAccess.fileSerial, _
            DLLGXFileAccess.fileType, _
            DLLGXFileAccess.guid(0), _
            DLLGXFileAccess.fileguid(0), _
            DLLGXFileAccess.hardwareID, _
            DLLGXFileAccess.timeChangeFlag, _
            DLLGXFileAccess.startSerial, _
            DLLGXFileAccess.endSerial, _
            DLLGXFileAccess.startTimeSec, _
            DLLGXFileAccess.startTimeMsec, _
            DLLGXFileAccess.endTimeSec, _
            DLLGXFileAccess.endTimeMsec, _
            DLLGXFileAccess.startFactor, _
            DLLGXFileAccess.endFactor)
150:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lhGX_Direct, _
            DLLGXFileAccess.modeCode, _
            DLLGXFileAccess.fileHeader, _
            DLLGXFileAccess.dataNum, _
            DLLGXFileAccess.scanInterval, _
            DLLGXFileAccess.dstFlag, _
            DLLGXFileAccess.gxTimeZone, _
            DLLGXFileAccess.logDigit, _
            DLLGXFileAccess.crcStatus, _
            DLLGXFileAccess.trigIdx, _
            DLLGXFileAccess.trigTimeSec, _
            DLLGXFileAccess.trigTimeMsec)
160:        ti_F = Trim(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.fileHeader, _
                     "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True))
170:        ti_R = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.modeCode, _
                     sTextChars, True)
            'Beginn DATA-Saving
180:        DllDXADVFileAccess.DllDXADVtoDateTime(DLLGXFileAccess.startTimeSec.low, lYear, lMonth, lDay, lHour, lMinute, lSecond)
190:        ti_DD = lDay.ToString("00")
200:        ti_MM = lMonth.ToString("00")
210:        ti_YY = Microsoft.VisualBasic.Right((lYear.ToString("00")), 2)
220:        ti_HH = lHour.ToString("00")
230:        ti__mm = lMinute.ToString("00")
240:        ti_SS = lSecond.ToString("00")
250:        ti_YYYY = CStr(IIf(Val(ti_YY) >= 70, "19" + ti_YY, "20" + ti_YY))

260:        ti_C = Trim(DLLGXFileAccess.fileSerial.ToString)
270:        ti_S = Trim(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.hardwareID, _
                    "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True))
280:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupNum(lhGX_Direct, _
                          DLLGXFileAccess.groupNum)
            ' Group index from 0 to groupNum - 1, refreshed on each pass by DllGXFAGetGroupInfo
            ' into the shared grpValidFlag and groupName. Group g lands in ti_(g+1), so the result
            ' holds at most 36 group names. A group whose valid flag is False leaves its ti_ field
            ' with whatever an earlier call stored there, and a groupNum of 0 skips the loop
            ' entirely.
            Dim g As Integer
290:        For g = 0 To DLLGXFileAccess.groupNum - 1
300:            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupInfo(lhGX_Direct, _
                                   g, _
                                   DLLGXFileAccess.grpValidFlag, _
                                   DLLGXFileAccess.grpNo, _
                                   DLLGXFileAccess.chNumInGrp, _
                                   DLLGXFileAccess.groupName)
310:            If DLLGXFileAccess.grpValidFlag <> False Then
320:                Select Case g
                        ' Group index 0 fills ti_1, and each following case moves one step on, so
                        ' index 9 fills ti_10 and index 35 fills ti_36, the last group that
                        ' reaches the result array.
                        Case 0
                            ' Group names go through the same fkt_StrFilter call and character set
                            ' as the file header and hardware ID, but unlike those two they are
                            ' not trimmed.
                            ti_1 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
330:
                        Case 1
                            ti_2 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
340:
                        Case 2
                            ti_3 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
350:
                        Case 3
                            ti_4 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
360:
                        Case 4
                            ti_5 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
370:
                        Case 5
                            ti_6 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                  "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
380:
                        Case 6
                            ti_7 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                 "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
390:
                        Case 7
                            ti_8 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                  "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
400:
                        Case 8
                            ti_9 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                  "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
410:
                        Case 9
                            ti_10 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                    "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
420:
                        Case 10
                            ti_11 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                    "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
430:
                        Case 11
                            ti_12 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                            "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
440:
                        Case 12
                            ti_13 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                            "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
450:
                        Case 13
                            ti_14 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                           "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
460:
                        Case 14
                            ti_15 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                             "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
470:
                        Case 15
                            ti_16 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
480:
                        Case 16
                            ti_17 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                 "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
490:
                        Case 17
                            ti_18 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                  "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
500:
                        ' From index 18 upward the names fill ti_19 to ti_36. The result array is
                        ' built from a fixed list, so a further group would also need its own ti_
                        ' field and its own row there.
                        Case 18
                            ti_19 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                  "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
510:
                        Case 19
                            ti_20 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
520:
                        Case 20
                            ti_21 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
530:
                        Case 21
                            ti_22 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
540:
                        Case 22
                            ti_23 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
550:
                        Case 23
                            ti_24 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
560:
                        Case 24
                            ti_25 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
570:
                        Case 25
                            ti_26 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
580:
                        Case 26
                            ti_27 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                 "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
590:
                        Case 27
                            ti_28 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
600:
                        Case 28
                            ti_29 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                       "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
610:
                        Case 29
                            ti_30 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                       "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
620:
                        Case 30
                            ti_31 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                          "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
630:
                        Case 31
                            ti_32 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
640:
                        Case 32
                            ti_33 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                         "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
650:
                        Case 33
                            ti_34 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
660:
                        Case 34
                            ti_35 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                     "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
670:
                        Case 35
                            ti_36 = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                      "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
680:
                        ' Index 36 is the 37th group. Its name is filtered into the local s and is
                        ' not copied into any ti_ field. Groups from index 37 on match no case, so
                        ' groups past the 36th are read but never reach the result.
                        Case 36
690:                        Dim s As String
                            s = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                         "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
700:
                    End Select
710:
                End If
720:
            Next g
730:
740:        'Assign terms of use, which are constant during a measuring
750:        GXGetBatchInfo(lhandle, sFileName, sBatchActive, sBatchName, lLotNo, sBatchNo, sBatchClient, sBatchOrder, sBatchComment, sText1, sText2, sText3, sText4, sText5, sText6, sText7, sText8, sText9, sText10, sText11, sText12, sText13, sText14, sText15, sText16, sText17, sText18)
760:        If CBool(sBatchActive) = True Then
770:            ti_B = DllDXFileAccess.fkt_StrFilter(sBatchName, _
                 "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
780:            ti_L = Trim(Str(lLotNo))
790:            ti_LL = lLotNo.ToString("00")
800:            ti_LLL = lLotNo.ToString("000")
810:            ti_LLLL = lLotNo.ToString("0000")
820:            ti_C1 = sBatchClient
830:            ti_C2 = sBatchOrder
840:            ti_C3 = sBatchComment
850:
            Else
860:            ti_B = ""
870:            ti_L = ""
880:            ti_LL = "00"
890:            ti_LLL = "000"
900:            ti_LLLL = "0000"
910:            ti_C1 = ""
920:            ti_C2 = ""
930:            ti_C3 = ""
940:
            End If
950:        Dim arr(,) As String = { _
                                  {"ti_O", ti_O}, _
                                  {"ti_B", ti_B}, _
                                  {"ti_C", ti_C}, _
                                  {"ti_C1", ti_C1}, _
                                  {"ti_C2", ti_C2}, _
                                  {"ti_C3", ti_C3}, _
                                  {"ti_L", ti_L}, _
                                  {"ti_LL", ti_LL}, _
                                  {"ti_LLL", ti_LLL}, _
                                  {"ti_LLLL", ti_LLLL}, _
                                  {"ti_F", ti_F}, _
                                  {"ti_DD", ti_DD}, _
                                  {"ti_MM", ti_MM}, _
                                  {"ti_YY", ti_YY}, _
                                  {"ti_YYYY", ti_YYYY}, _
                                  {"ti_HH", ti_HH}, _
                                  {"ti__mm", ti__mm}, _
                                  {"ti_SS", ti_SS}, _
                                  {"ti_S", ti_S}, _
                                  {"ti_1", ti_1}, _
                                  {"ti_2", ti_2}, _
                                  {"ti_3", ti_3}, _
                                  {"ti_4", ti_4}, _
                                  {"ti_5", ti_5}, _
                                  {"ti_6", ti_6}, _
                                  {"ti_7", ti_7}, _
                                  {"ti_8", ti_8}, _
                                  {"ti_9", ti_9}, _
                                  {"ti_10", ti_10}, _
                                  {"ti_11", ti_11}, _
                                  {"ti_12", ti_12}, _
                                  {"ti_13", ti_13}, _
                                  {"ti_14", ti_14}, _
                                  {"ti_15", ti_15}, _
                                  {"ti_16", ti_16}, _
                                  {"ti_17", ti_17}, _
                                  {"ti_18", ti_18}, _
                                  {"ti_19", ti_19}, _
                                  {"ti_20", ti_20}, _
                                  {"ti_21", ti_21}, _
                                  {"ti_22", ti_22}, _
                                  {"ti_23", ti_23}, _
                                  {"ti_24", ti_24}, _
                                  {"ti_25", ti_25}, _
                                  {"ti_26", ti_26}, _
                                  {"ti_27", ti_27}, _
                                  {"ti_28", ti_28}, _
                                  {"ti_29", ti_29}, _
                                  {"ti_30", ti_30}, _
                                  {"ti_31", ti_31}, _
                                  {"ti_32", ti_32}, _
                                  {"ti_33", ti_33}, _
                                  {"ti_34", ti_34}, _
                                  {"ti_35", ti_35}, _
                                  {"ti_36", ti_36}, _
                                  {"ti_R", ti_R}}
960:        If lhandle = 0 Then Call DLLGXFileAccess.DllGXFACloseFile(lhGX_Direct)
970:        GXGetFileElements = arr
        Catch ex As Exception
990:        sb.Append("Error line: " & Err.Erl).AppendLine()
1000:       sb.Append(ex.ToString).AppendLine()
1010:       clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, _
                            EventLogEntryType.Error, True)
1020:       Dim arr(,) As String = { _
                    {"ti_O", ""}, _
                    {"ti_B", ti_B}}
1030:       If lhandle = 0 Then Call DLLGXFileAccess.DllGXFACloseFile(lhGX_Direct)
1040:       GXGetFileElements = arr
        End Try

    End Function

    ''' <summary>
    ''' Reads alarm number alarmNo and translates it into channel, data index, start date and time,
    ''' level, type text and status text, all returned through ByRef parameters. The channel comes
    ''' back 1-based, so channel index 0 becomes channel 1. alarmNo goes straight to
    ''' DllGXFAGetAlarmInfo, and the only check rejects values above alarmNum; a rejected call
    ''' returns with every output unchanged. After an exception the outputs keep whatever was set
    ''' before it, and a file opened here is still closed after End Try.
    ''' </summary>
    Friend Sub GXGetAlarmInfo(ByVal lhandle As Integer, ByVal sFileName As String, _
        ByVal alarmNo As Integer, _
        ByRef lAlarmChannelNo As Integer, _
        ByRef lAlarmStartNo As Integer, _
        ByRef sAlarmStartDate As String, _
        ByRef sAlarmStartTime As String, _
        ByRef sAlarmType As String, _
        ByRef sAlarmTypeShort As String, _
        ByRef lAlarmLevel As Integer, _
        ByRef sAlarmAction As String, _
        Optional ByRef lAlarmSerial As Integer = 0 _
        )

        ' Opens File
        Dim lhGX_Direct As Integer
        ' Receives the converted DateTime from ConvertSmartDacRecorderTimeInSecToDateTime; only
        ' the date and time strings from that call are passed back to the caller.
        Dim dTime As DateTime

        'Declaration of Constants and Collection
        Dim sb As StringBuilder
10:     sb = New StringBuilder
20:     sb.Append("DLLGXFileAccessFkt.GXGetAlarmInfo").AppendLine()
30:     sb.Append(sFileName).AppendLine()
40:     'Get file information for import GX -----------------------------------------
50:     Try
60:         lhGX_Direct = lhandle
70:         If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhGX_Direct)
80:         dy_iErrStatus = DLLGXFileAccess.DllGXFAGetAlarmNum(lhGX_Direct, DLLGXFileAccess.alarmNum)
90:         If alarmNo > DLLGXFileAccess.alarmNum Then
                ' The Exit Sub below leaves before the close that follows End Try, so a file
                ' opened by this call must be closed here.
                If lhandle = 0 Then Call DLLGXFileAccess.DllGXFACloseFile(lhGX_Direct)
                Exit Sub
            End If
            ' The common info is read for its dstFlag and gxTimeZone, which the time conversion
            ' further down needs. It must come before that conversion, or the conversion would use
            ' the shared values left from an earlier file.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(lhGX_Direct, _
            DLLGXFileAccess.modeCode, _
            DLLGXFileAccess.fileHeader, _
            DLLGXFileAccess.dataNum, _
            DLLGXFileAccess.scanInterval, _
            DLLGXFileAccess.dstFlag, _
            DLLGXFileAccess.gxTimeZone, _
            DLLGXFileAccess.logDigit, _
            DLLGXFileAccess.crcStatus, _
            DLLGXFileAccess.trigIdx, _
            DLLGXFileAccess.trigTimeSec, _
            DLLGXFileAccess.trigTimeMsec)
100:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetAlarmInfo(lhGX_Direct, alarmNo, _
                                                                    DLLGXFileAccess.alarmSerial, _
                                                                    DLLGXFileAccess.alarmChIdx, _
                                                                    DLLGXFileAccess.alarmStatus, _
                                                                    DLLGXFileAccess.level, _
                                                                    DLLGXFileAccess.alarmType, _
                                                                    DLLGXFileAccess.dataIndex, _
                                                                    DLLGXFileAccess.alarmTimeSec, _
                                                                    DLLGXFileAccess.alarmTimeMsec, _
                                                                    DLLGXFileAccess.mltBit)
110:        lAlarmSerial = DLLGXFileAccess.alarmSerial
120:
            'Ermitteln der Channel Nummer
130:        lAlarmChannelNo = DLLGXFileAccess.alarmChIdx + 1
140:        Select Case DLLGXFileAccess.level
                ' The recorder reports the level as a single bit: 1, 2, 4 and 8 become levels 1 to
                ' 4, so a raw value of 4 yields level 3.
                Case 1
                    lAlarmLevel = 1
150:
                Case 2
                    lAlarmLevel = 2
160:
                Case 4
                    lAlarmLevel = 3
170:
                Case 8
                    lAlarmLevel = 4
180:
                Case 16
                    ' A raw level of 16 is passed on as the marker 1234, not as a fifth level.
                    lAlarmLevel = 1234
190:
                ' Zero, values above 16 and any combination of bits, such as 3, all give level 0.
                Case Else
                    lAlarmLevel = 0
200:
            End Select
210:        lAlarmStartNo = DLLGXFileAccess.dataIndex
220:
230:        ConvertSmartDacRecorderTimeInSecToDateTime( _
            DLLGXFileAccess.alarmTimeSec.low, _
            DLLGXFileAccess.alarmTimeMsec, _
            dTime, _
            DLLGXFileAccess.dstFlag, _
            DLLGXFileAccess.gxTimeZone, _
            sAlarmStartDate, _
            sAlarmStartTime)
260:        Select Case DLLGXFileAccess.alarmType
                ' Types 0 to 8 each set a long text and a short code; type 5, for example, gives
                ' "Delay High" and "tH".
                Case 0
                    sAlarmType = "OFF"
                    sAlarmTypeShort = "OFF"
270:
                Case 1
                    sAlarmType = "High"
                    sAlarmTypeShort = "H"
280:
                Case 2
                    sAlarmType = "Low"
                    sAlarmTypeShort = "L"
290:
                Case 3
                    sAlarmType = "Rate of change High"
                    sAlarmTypeShort = "rH"
300:
                Case 4
                    sAlarmType = "Rate of change Low"
                    sAlarmTypeShort = "rL"
310:
                Case 5
                    sAlarmType = "Delay High"
                    sAlarmTypeShort = "tH"
320:
                Case 6
                    sAlarmType = "Delay Low"
                    sAlarmTypeShort = "tL"
330:
                Case 7
                    sAlarmType = "Difference High"
                    sAlarmTypeShort = "dH"
340:
                Case 8
                    sAlarmType = "Difference Low"
                    sAlarmTypeShort = "dL"
350:
                Case Else
                    ' For an unlisted type only sAlarmType is cleared; sAlarmTypeShort keeps the
                    ' value the caller passed in.
                    sAlarmType = ""
360:
            End Select
370:        Select Case DLLGXFileAccess.alarmStatus
                ' The status is compared against the DLLGXFA_ALMSTS constants, so the output does
                ' not depend on their numeric values. Any other status becomes "UNKNOWN".
                Case DLLGXFileAccess.DLLGXFA_ALMSTS_On
                    sAlarmAction = "ON"
380:
                Case DLLGXFileAccess.DLLGXFA_ALMSTS_Off
                    sAlarmAction = "OFF"
390:
                Case DLLGXFileAccess.DLLGXFA_ALMSTS_Ack
                    sAlarmAction = "ACK"
400:
                Case Else
                    sAlarmAction = "UNKNOWN"
410:
            End Select
420:
        Catch ex As Exception
430:        sb.Append("Error line: " & Err.Erl).AppendLine()
440:        sb.Append(ex.ToString).AppendLine()
450:        clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, _
                            EventLogEntryType.Error, True)
460:
        End Try
470:    If lhandle = 0 Then Call DLLGXFileAccess.DllGXFACloseFile(lhGX_Direct)

    End Sub    'GXGetAlarmInfo
#End Region


End Module
