''' <summary>
''' Reads header metadata of a WDF waveform file through DL850APIPublic and hands it back as
''' two-column name/value string arrays. fkt_ReadDL850FileInfo opens the file and collects one
''' DL850Channel record per block of every trace, trace by trace. It then closes the handle, writes
''' a summary into the given ListBox, sets gl_iMeasurementcount, gl_lMeasChannelCount,
''' gl_lMathChannelCount and gl_lExtChannelCount, and returns an 11-row array. DL850GetFileElements
''' opens the file on its own, reads the date and time of trace 0 block 0 and spreads them into the
''' module-level ti_ values, which it returns as a 55-row array. On an exception both set
''' dy_sErrorMessage and log through clsLog.Eventlog; the first then returns Nothing and the second
''' a 2-row array of empty strings.
''' </summary>
Module mod_dl850


    ''' <summary>
    ''' fkt_ReadDL850FileInfo - liest die Basisdaten der DL850 Datei.
    ''' Die Blöcke werden gezählt, die weiteren Infos werden durchgelaufen.
    ''' Rückgabe ist ein 2-dimensionales Array mit [Meldung, Wert]
    ''' </summary>
    ''' <returns>Info-Daten aus WaveDif-Datei
    ''' - fct_file_info(10, 1)
    ''' - Meldung = Bezeichnung der Information
    ''' - Infotext = Wert der Information
    ''' </returns>
    Friend Function fkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array

10:     Try
20:         Dim sFileType As String = "WDF"
30:         Dim sDeviceType As String = "DL850"
40:         Dim sFileMessage As String = "" ' ist im Header der DL850 nicht als Info hinterlegt
50:         Dim sTraceName As String = ""
60:         Dim sStartTimeSync As String = ""
70:         Dim sEndTimeSync As String = "" '' Endzeit der Messung ist nicht direkt gespeichert
80:         Dim t_DL850Channels As New List(Of DL850Channel)
90:         Dim t_DL850c As DL850Channel
100:        Dim t_fileHandle As IntPtr
110:        Dim t_vdata_block As Integer
120:        Dim t_y As UShort
130:        Dim t_x As UShort
140:        Dim t_TraceCnt As UShort
150:        '' Öffnen des File-Handle
160:        DL850APIPublic.WdfOpenFileEx(t_fileHandle, sFileName, WDFOpenModeKind.wdfOpenModeNormal)

170:        t_TraceCnt = 99
180:        DL850APIPublic.WdfGetTraceNumber(t_fileHandle, t_TraceCnt)

190:        Dim t_sTraceName As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_TRACE_NAME) ' MAX_DATA_NAME ist 16, mit Nullzeichen am Schluss ==> +1
200:        Dim t_iBlockCnt As UShort
210:        Dim t_iDataType As Integer
220:        Dim t_sVDataType As String = ""
230:        Dim t_lBlockSize As Long
240:        Dim t_dTraceVOffset As Double, t_dTraceHOffset As Double
250:        Dim t_dTraceVResolution As Double, t_dTraceHResolution As Double
260:        Dim t_dTraceVIllegalData As Double
270:        Dim t_sBitName As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_BIT_NAME)
280:        Dim t_sTraceVUnit As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_V_UNIT)
290:        Dim t_sTraceHUnit As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_H_UNIT)
300:        Dim t_sTraceDate As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_DATE)
310:        Dim t_sTraceTime As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_TIME)
320:        Dim fct_file_info(,) As String

330:        For t_y = 0 To t_TraceCnt - 1
340:            DL850APIPublic.WdfGetTraceName(t_fileHandle, t_y, t_sTraceName)

350:            sTraceName = sTraceName & t_sTraceName.ToString & ", "

360:            DL850APIPublic.WdfGetTraceBlockNumber(t_fileHandle, t_y, t_iBlockCnt)

370:            For t_x = 0 To t_iBlockCnt - 1
380:                t_DL850c.iBlockNo = t_x

390:                t_DL850c.sTraceName = t_sTraceName.ToString

400:                DL850APIPublic.WdfGetVDataType(t_fileHandle, t_y, t_x, t_iDataType)

410:                t_DL850c.sLogicBitName0 = ""
420:                t_DL850c.sLogicBitName1 = ""
430:                t_DL850c.sLogicBitName2 = ""
440:                t_DL850c.sLogicBitName3 = ""
450:                t_DL850c.sLogicBitName4 = ""
460:                t_DL850c.sLogicBitName5 = ""
470:                t_DL850c.sLogicBitName6 = ""
480:                t_DL850c.sLogicBitName7 = ""

490:                Select Case t_iDataType

                        ' For unsigned 16-bit blocks the eight logic bit names 0 to 7 are read
                        ' into sLogicBitName0 to sLogicBitName7. The calls pass the trace index
                        ' t_y but not the block index t_x, so every block of one trace receives
                        ' the same names. The single StringBuilder t_sBitName is reused for each
                        ' call, and its text is taken with ToString right after that call, so each
                        ' field holds the result of its own read.
                        Case DataType.DataTypeUINT16

                            ' t_sVDataType lives outside both loops and is set only by the three
                            ' matched cases, so a block of any other data type keeps the label of
                            ' the block read before it, or "" for the very first block.
                            t_sVDataType = "DataTypeUINT16"

500:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, t_vdata_block, t_sBitName)
510:                        t_DL850c.sLogicBitName0 = t_sBitName.ToString

520:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 0, t_sBitName)
530:                        t_DL850c.sLogicBitName0 = t_sBitName.ToString

540:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 1, t_sBitName)
550:                        t_DL850c.sLogicBitName1 = t_sBitName.ToString

560:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 2, t_sBitName)
570:                        t_DL850c.sLogicBitName2 = t_sBitName.ToString

580:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 3, t_sBitName)
590:                        t_DL850c.sLogicBitName3 = t_sBitName.ToString

600:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 4, t_sBitName)
610:                        t_DL850c.sLogicBitName4 = t_sBitName.ToString

620:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 5, t_sBitName)
630:                        t_DL850c.sLogicBitName5 = t_sBitName.ToString

640:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 6, t_sBitName)
650:                        t_DL850c.sLogicBitName6 = t_sBitName.ToString

660:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 7, t_sBitName)
670:                        t_DL850c.sLogicBitName7 = t_sBitName.ToString
680:

                        ' The signed 16-bit branch repeats the same eight bit-name reads as the
                        ' unsigned one; only the label differs, so a change to how bit names are
                        ' read must be made in both branches.
                        Case DataType.DataTypeSINT16

                            ' This label, like the other two, is what ends up in
                            ' sTraceBlockDataType and in the ListBox Data Type row.
                            t_sVDataType = "DataTypeSINT16"

690:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, t_vdata_block, t_sBitName)
700:                        t_DL850c.sLogicBitName0 = t_sBitName.ToString

710:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 0, t_sBitName)
720:                        t_DL850c.sLogicBitName0 = t_sBitName.ToString

730:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 1, t_sBitName)
740:                        t_DL850c.sLogicBitName1 = t_sBitName.ToString

750:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 2, t_sBitName)
760:                        t_DL850c.sLogicBitName2 = t_sBitName.ToString

770:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 3, t_sBitName)
780:                        t_DL850c.sLogicBitName3 = t_sBitName.ToString

790:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 4, t_sBitName)
800:                        t_DL850c.sLogicBitName4 = t_sBitName.ToString

810:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 5, t_sBitName)
820:                        t_DL850c.sLogicBitName5 = t_sBitName.ToString

830:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 6, t_sBitName)
840:                        t_DL850c.sLogicBitName6 = t_sBitName.ToString

850:                        DL850APIPublic.WdfGetLogicBitName(t_fileHandle, t_y, 7, t_sBitName)
860:                        t_DL850c.sLogicBitName7 = t_sBitName.ToString
870:

                        ' Logic blocks only get their label; their sLogicBitName fields keep the
                        ' "" set just before the Select, so they end up with empty bit names.
                        Case DataType.DataTypeLOGIC16

880:                        t_sVDataType = "DataTypeLOGIC16"
890:

                    End Select

900:                t_DL850c.sTraceBlockDataType = t_sVDataType

910:                DL850APIPublic.WdfGetVUnit(t_fileHandle, t_y, t_x, t_sTraceVUnit)
920:                t_DL850c.sTraceVUnit = t_sTraceVUnit.ToString

930:                DL850APIPublic.WdfGetHUnit(t_fileHandle, t_y, t_x, t_sTraceHUnit)
940:                t_DL850c.sTraceHUnit = t_sTraceHUnit.ToString

950:                DL850APIPublic.WdfGetVOffset(t_fileHandle, t_y, t_x, t_dTraceVOffset)
960:                t_DL850c.dTraceVOffset = t_dTraceVOffset

970:                DL850APIPublic.WdfGetVResolution(t_fileHandle, t_y, t_x, t_dTraceVResolution)
980:                t_DL850c.dTraceVResolution = t_dTraceVResolution 'value*dTraceVResolution+dTraceVOffset

990:                DL850APIPublic.WdfGetHResolution(t_fileHandle, t_y, t_x, t_dTraceHResolution)
1000:               t_DL850c.dTraceHResolution = t_dTraceHResolution

1010:               DL850APIPublic.WdfGetVIllegalData(t_fileHandle, t_y, t_x, t_dTraceVIllegalData)
1020:               t_DL850c.dTraceVIllegalData = t_dTraceVIllegalData

1030:               DL850APIPublic.WdfGetHOffset(t_fileHandle, t_y, t_x, t_dTraceHOffset)
1040:               t_DL850c.dTraceHOffset = t_dTraceHOffset

1050:               DL850APIPublic.WdfGetDate(t_fileHandle, t_y, t_x, t_sTraceDate)
1060:               t_DL850c.sTraceDate = t_sTraceDate.ToString

1070:               DL850APIPublic.WdfGetTime(t_fileHandle, t_y, t_x, t_sTraceTime)
1080:               t_DL850c.sTraceTime = t_sTraceTime.ToString

1090:               DL850APIPublic.WdfGetBlockSize64(t_fileHandle, t_y, t_x, t_lBlockSize)
1100:               t_DL850c.lBlockSize = t_lBlockSize

1110:               t_DL850Channels.Add(t_DL850c)
1120:

                Next t_x
1130:
            Next t_y


1140:       DL850APIPublic.WdfCloseFile(t_fileHandle)

1150:       With obj_lstview.Items
1160:           .Clear()

1170:           .Add("File Type: " & vbTab & sFileType)

1180:           .Add("Device Type: " & vbTab & sDeviceType)

1190:           .Add("File Message: " & vbTab & sFileMessage)

1200:           .Add("Trace Count: " & vbTab & t_TraceCnt.ToString)

1210:           .Add("Trace: " & vbTab & sTraceName)

1220:           .Add("Block Count: " & vbTab & t_iBlockCnt.ToString)


                ' Lists the first block of each trace. Records are stored trace by trace, so with
                ' t_iBlockCnt blocks per trace the first block of trace bi sits at bi *
                ' t_iBlockCnt; with 3 traces of 2 blocks the indices read are 0, 2 and 4.
                ' t_iBlockCnt holds the count read last, that of the final trace, so this indexing
                ' matches only when every trace has that many blocks. The Trace row above holds
                ' every name followed by ", ", so traces A and B show as "A, B, ". If a later step
                ' throws, the ListBox stays cleared and partly filled.
                Dim bi As Integer
                ' Schleife über Anzahl der möglichen kanäle
1230:           For bi = 0 To (t_TraceCnt - 1)

1240:               .Add("  Info Trace/Channel " & bi.ToString & "  ~~~~~~~~~~~~~~~")

1250:               .Add("  Trace Name: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).sTraceName)

1260:               .Add("  Unit Vert.: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).sTraceVUnit)

1270:               .Add("  Unit Horiz.: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).sTraceHUnit)

1280:               .Add("  Data Type: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).sTraceBlockDataType)

1290:               .Add("  Resolution H.: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).dTraceHResolution)

1300:               .Add("  Resolution V.: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).dTraceVResolution)

1310:               .Add("  Illegal Data: " & vbTab & t_DL850Channels(bi * t_iBlockCnt).dTraceVIllegalData)
1320:

                Next

                ' Lists records 0 to t_iBlockCnt - 1, which in trace-by-trace order are the blocks
                ' of trace 0 only; with 2 blocks per trace, indices 0 and 1 are trace 0's blocks 0
                ' and 1. Str turns a non-negative Long into text with a leading space, which Trim
                ' removes, so a size of 1000 shows as "1000".
                Dim bii As Integer
                ' Schleife über Anzahl der Datenblöcke
1330:           For bii = 0 To t_iBlockCnt - 1

1340:               .Add("  Info Block " & bii.ToString & "  #####################")
1350:               .Add("  Data Count: " & vbTab & Trim(Str(t_DL850Channels(bii).lBlockSize)))

1360:               .Add("  Start Date: " & vbTab & t_DL850Channels(bii).sTraceDate)

1370:               .Add("  Start Time: " & vbTab & t_DL850Channels(bii).sTraceTime)
1380:

                Next
1390:
            End With

1400:       gl_iMeasurementcount = t_DL850Channels(0).lBlockSize

1410:       gl_lMeasChannelCount = t_TraceCnt

1420:       gl_lMathChannelCount = 0

1430:       gl_lExtChannelCount = 0

1440:       fct_file_info = New String(10, 1) {{"sFileType", sFileType}, _
                                                {"sDeviceType", sDeviceType}, _
                                                {"sFileMessage", sFileMessage}, _
                                                {"lMeasChannelCount", t_TraceCnt.ToString}, _
                                                {"lMathChannelCount", gl_lMathChannelCount.ToString}, _
                                                {"lExtChannelCount", gl_lExtChannelCount.ToString}, _
                                                {"lValidDataCount", Nothing}, _
                                                {Nothing, Nothing}, _
                                                {Nothing, Nothing}, _
                                                {Nothing, Nothing}, _
                                                {Nothing, Nothing}}

            ' Row 6 and gl_iMeasurementcount both take the size of trace 0 block 0. When no record
            ' was collected, reading index 0 throws, at the latest at the gl_iMeasurementcount
            ' assignment, and the catch returns Nothing instead of this array. Rows 4 and 5 always
            ' read "0" because both counters are zeroed just before the array is built.
            fct_file_info(6, 1) = t_DL850Channels(0).lBlockSize.ToString
            ' Rows 7 to 10 start as Nothing in the initializer and get both their name and value
            ' here.
            fct_file_info(7, 0) = "sStartDate"
            ' The start date and time are those of trace 0 block 0 as the API returned them, kept
            ' as text without parsing, unlike in DL850GetFileElements where they are converted to
            ' DateTime.
            fct_file_info(7, 1) = t_DL850Channels(0).sTraceDate
            fct_file_info(8, 0) = "sStartTime"
            fct_file_info(8, 1) = t_DL850Channels(0).sTraceTime
            ' sStartTimeSync and sEndTimeSync are set to "" at the top and never assigned again,
            ' so rows 9 and 10 always carry empty values.
            fct_file_info(9, 0) = "sStartTimeEasy"
            fct_file_info(9, 1) = sStartTimeSync
            fct_file_info(10, 0) = "sEndTimeEasy"
            ' The returned array has rows 0 to 10 and two columns, with the name in column 0 and
            ' the value in column 1.
            fct_file_info(10, 1) = sEndTimeSync

1450:       Return fct_file_info

        Catch ex As Exception

1470:       dy_sErrorMessage = "Error line: " & Err.Erl 'Erl ermittelt die Codezeilennummer!

1480:       clsLog.Eventlog("AdvRptExcelV2.mod_dl850.fkt_ReadDL850FileInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

1490:       Return Nothing

        End Try

    End Function ' fkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array


    ''' <summary>
    ''' DL850GetFileElements
    ''' Zweck der Funktion: Lesen aller Global-Metadaten, WDF-Datei-Variante.
    ''' </summary>
    ''' <param name="lhandle">File Handle</param>
    ''' <param name="sFileName">File Name</param>
    ''' <returns>Liefert Metadaten-Array</returns>
    Friend Function DL850GetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array

10:     Dim fct_file_elements(,) As String
20:     Dim wdf_hd As IntPtr

        ' sub_clearFormatTags runs first, then only trace 0 block 0 is read, whatever else the
        ' file holds. The date and time strings become DateTime by implicit conversion, which
        ' parses with the current culture; only day, month and year of the first and hour, minute
        ' and second of the second are used. Parts are zero-padded, so day 5 gives "05", and ti_YY
        ' drops the first two digits of a four-digit year. ti_O is not set here and goes out with
        ' whatever value it already holds; ti_LL to ti_LLLL are fixed zero strings.
        Try
30:         DllDXFileAccess.sub_clearFormatTags()
40:
50:
60:
70:         Dim wdf_ch As UInt16 = 0 ', Channel/Trace
80:         Dim wdf_bl As UInt16 = 0 ', Block

90:         Dim wdf_sDate As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_DATE)
100:        Dim wdf_sTime As New System.Text.StringBuilder(WDFBufferSize.MAX_WDF_TIME)

110:        DL850APIPublic.WdfOpenFileEx(wdf_hd, sFileName, WDFOpenModeKind.wdfOpenModeNormal)

120:        DL850APIPublic.WdfGetDate(wdf_hd, wdf_ch, wdf_bl, wdf_sDate)
130:        Dim wdf_dtDate As DateTime = wdf_sDate.ToString

140:        DL850APIPublic.WdfGetTime(wdf_hd, wdf_ch, wdf_bl, wdf_sTime)
150:        Dim wdf_dtTime As DateTime = wdf_sTime.ToString

160:        DL850APIPublic.WdfCloseFile(wdf_hd)

170:        ti_F = "0" ' - Info - Information, 0 = Falsch, 1 = Wahr, CHAR(1) oder CHAR(0)
180:        ti_C = "0" ' - Info - Classifire, 0 = Falsch, 1 = Wahr, CHAR(1) oder CHAR(0)
190:        ti_S = "" ' - Status, Einsatz sichernt setzen

200:        ti_1 = "" ' - Status, Einsatz sichernt setzen
210:        ti_2 = "" ' - Status, Einsatz sichernt setzen
220:        ti_3 = "" ' - Status, Einsatz sichernt setzen
230:        ti_4 = "" ' - Status, Einsatz sichernt setzen
240:        ti_5 = "" ' - Status, Einsatz sichernt setzen
250:        ti_6 = "" ' - Status, Einsatz sichernt setzen
260:        ti_7 = "" ' - Status, Einsatz sichernt setzen
270:        ti_8 = "" ' - Status, Einsatz sichernt setzen
280:        ti_9 = "" ' - Status, Einsatz sichernt setzen
290:        ti_10 = "" ' - Status, Einsatz sichernt setzen
300:        ti_11 = "" ' - Status, Einsatz sichernt setzen
310:        ti_12 = "" ' - Status, Einsatz sichernt setzen
320:        ti_13 = "" ' - Status, Einsatz sichernt setzen
330:        ti_14 = "" ' - Status, Einsatz sichernt setzen
340:        ti_15 = "" ' - Status, Einsatz sichernt setzen
350:        ti_16 = "" ' - Status, Einsatz sichernt setzen
360:        ti_17 = "" ' - Status, Einsatz sichernt setzen
370:        ti_18 = "" ' - Status, Einsatz sichernt setzen
380:        ti_19 = "" ' - Status, Einsatz sichernt setzen
390:        ti_20 = "" ' - Status, Einsatz sichernt setzen
400:        ti_21 = "" ' - Status, Einsatz sichernt setzen
410:        ti_22 = "" ' - Status, Einsatz sichernt setzen
420:        ti_23 = "" ' - Status, Einsatz sichernt setzen
430:        ti_24 = "" ' - Status, Einsatz sichernt setzen
440:        ti_25 = "" ' - Status, Einsatz sichernt setzen
450:        ti_26 = "" ' - Status, Einsatz sichernt setzen
460:        ti_27 = "" ' - Status, Einsatz sichernt setzen
470:        ti_28 = "" ' - Status, Einsatz sichernt setzen
480:        ti_29 = "" ' - Status, Einsatz sichernt setzen
490:        ti_30 = "" ' - Status, Einsatz sichernt setzen
500:        ti_31 = "" ' - Status, Einsatz sichernt setzen
510:        ti_32 = "" ' - Status, Einsatz sichernt setzen
520:        ti_33 = "" ' - Status, Einsatz sichernt setzen
530:        ti_34 = "" ' - Status, Einsatz sichernt setzen
540:        ti_35 = "" ' - Status, Einsatz sichernt setzen
550:        ti_36 = "" ' - Status, Einsatz sichernt setzen

560:        ti_DD = wdf_dtDate.Day.ToString("00")
570:        ti_MM = wdf_dtDate.Month.ToString("00")
580:        ti_YY = wdf_dtDate.Year.ToString.Substring(2)
590:        ti_YYYY = wdf_dtDate.Year.ToString("0000")
600:        ti_HH = wdf_dtTime.Hour.ToString("00")
610:        ti__mm = wdf_dtTime.Minute.ToString("00")
620:        ti_SS = wdf_dtTime.Second.ToString("00")

630:        ti_B = ""
640:        ti_L = ""
650:        ti_LL = "00"
660:        ti_LLL = "000"
670:        ti_LLLL = "0000"
680:        ti_C1 = ""
690:        ti_C2 = ""
700:        ti_C3 = ""

710:        fct_file_elements = {{"ti_O", ti_O} _
                                 , {"ti_B", ti_B} _
                                 , {"ti_C", ti_C} _
                                 , {"ti_C1", ti_C1} _
                                 , {"ti_C2", ti_C2} _
                                 , {"ti_C3", ti_C3} _
                                 , {"ti_L", ti_L} _
                                 , {"ti_LL", ti_LL} _
                                 , {"ti_LLL", ti_LLL} _
                                 , {"ti_LLLL", ti_LLLL} _
                                 , {"ti_F", ti_F} _
                                 , {"ti_DD", ti_DD} _
                                 , {"ti_MM", ti_MM} _
                                 , {"ti_YY", ti_YY} _
                                 , {"ti_YYYY", ti_YYYY} _
                                 , {"ti_HH", ti_HH} _
                                 , {"ti__mm", ti__mm} _
                                 , {"ti_SS", ti_SS} _
                                 , {"ti_S", ti_S} _
                                 , {"ti_1", ti_1} _
                                 , {"ti_2", ti_2} _
                                 , {"ti_3", ti_3} _
                                 , {"ti_4", ti_4} _
                                 , {"ti_5", ti_5} _
                                 , {"ti_6", ti_6} _
                                 , {"ti_7", ti_7} _
                                 , {"ti_8", ti_8} _
                                 , {"ti_9", ti_9} _
                                 , {"ti_10", ti_10} _
                                 , {"ti_11", ti_11} _
                                 , {"ti_12", ti_12} _
                                 , {"ti_13", ti_13} _
                                 , {"ti_14", ti_14} _
                                 , {"ti_15", ti_15} _
                                 , {"ti_16", ti_16} _
                                 , {"ti_17", ti_17} _
                                 , {"ti_18", ti_18} _
                                 , {"ti_19", ti_19} _
                                 , {"ti_20", ti_20} _
                                 , {"ti_21", ti_21} _
                                 , {"ti_22", ti_22} _
                                 , {"ti_23", ti_23} _
                                 , {"ti_24", ti_24} _
                                 , {"ti_25", ti_25} _
                                 , {"ti_26", ti_26} _
                                 , {"ti_27", ti_27} _
                                 , {"ti_28", ti_28} _
                                 , {"ti_29", ti_29} _
                                 , {"ti_30", ti_30} _
                                 , {"ti_31", ti_31} _
                                 , {"ti_32", ti_32} _
                                 , {"ti_33", ti_33} _
                                 , {"ti_34", ti_34} _
                                 , {"ti_35", ti_35} _
                                 , {"ti_36", ti_36} _
                                 }

720:        Return fct_file_elements

        Catch ex As Exception
            ' A date or time that will not convert throws before WdfCloseFile above.
            If wdf_hd <> IntPtr.Zero Then DL850APIPublic.WdfCloseFile(wdf_hd)
740:        dy_sErrorMessage = "Error line: " & Err.Erl 'Erl ermittelt die Codezeilennummer!

750:        clsLog.Eventlog("AdvRptExcelV2.mod_dl850.DL850GetFileElements", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

760:        fct_file_elements = {{"", ""}, {"", ""}}
770:        Return fct_file_elements

        End Try


    End Function 'DL850GetFileElements


End Module
