Imports System.Text

''' <summary>
''' Helpers the recorder readers share: text filters for the native buffers, the reset, filling
''' and listing of the report tags, the name of a file type, the split of a millisecond count into
''' the time strings and the ListBox display of a file's info.
''' </summary>
Partial Module DllDXFileAccess

    ''' <summary>
    ''' With PassThru True keeps only the characters of text that occur in Chars; with PassThru
    ''' False removes those characters. Without Chars the NUL characters of a native buffer are
    ''' removed.
    ''' </summary>
    Friend Function fkt_StrFilter(ByVal [text] As String, Optional ByVal Chars As String = vbNullChar, Optional ByVal PassThru As Boolean = False) As String
        Dim sb As New StringBuilder
        For Each c As Char In [text]
            If (Chars.IndexOf(c) >= 0) = PassThru Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Shows a reader's file info in the ListBox: "File damaged!" first when the CRC status says so,
    ''' then "label: value" for each row of arData whose label is not blank. Returns arData.
    ''' </summary>
    Friend Function fkt_ShowFileInfo(ByVal obj_lstview As ListBox, ByVal lCRCStatus As Integer, ByVal arLabel() As String, ByVal arData(,) As String) As Array
        With obj_lstview.Items
            .Clear()
            If lCRCStatus > 0 Then .Add(vbTab & "File damaged!")
            For k As Integer = 0 To arLabel.Length - 1
                If arLabel(k) <> "" Then .Add(arLabel(k) & ": " & vbTab & arData(k, 1))
            Next
        End With
        Return arData
    End Function

    ''' <summary>
    ''' A file-info reader's failure: logs the debug text with the exception, adds it line by line
    ''' to the ListBox and returns Nothing.
    ''' </summary>
    Friend Function fkt_ShowFileInfoError(ByVal obj_lstview As ListBox, ByVal sbDebug As StringBuilder, ByVal ex As Exception) As Array
        sbDebug.Append(ex.ToString).AppendLine()
        clsLog.Eventlog(sbDebug, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        For Each sLine As String In Split(sbDebug.ToString, vbLf)
            obj_lstview.Items.Add(sLine)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The text of a native buffer up to its first NUL character.
    ''' </summary>
    Friend Function fkt_TrimNull(ByRef sValue As String) As String
        Dim iPos As Integer = sValue.IndexOf(vbNullChar)
        If iPos >= 0 Then Return sValue.Substring(0, iPos)
        Return sValue
    End Function

    ''' <summary>
    ''' Empties the ti_* report tags before a GetFileElements call fills them.
    ''' </summary>
    Friend Sub sub_clearFormatTags()
        ti_R = "" : ti_O = "" : ti_B = "" : ti_C = "" : ti_C1 = "" : ti_C2 = "" : ti_C3 = ""
        ti_L = "" : ti_LL = "" : ti_LLL = "" : ti_LLLL = "" : ti_F = "" : ti_S = ""
        ti_DD = "" : ti_MM = "" : ti_YY = "" : ti_YYYY = "" : ti_HH = "" : ti__mm = "" : ti_SS = ""
        ti_1 = "" : ti_2 = "" : ti_3 = "" : ti_4 = "" : ti_5 = "" : ti_6 = "" : ti_7 = "" : ti_8 = "" : ti_9 = ""
        ti_10 = "" : ti_11 = "" : ti_12 = "" : ti_13 = "" : ti_14 = "" : ti_15 = "" : ti_16 = "" : ti_17 = "" : ti_18 = ""
        ti_19 = "" : ti_20 = "" : ti_21 = "" : ti_22 = "" : ti_23 = "" : ti_24 = "" : ti_25 = "" : ti_26 = "" : ti_27 = ""
        ti_28 = "" : ti_29 = "" : ti_30 = "" : ti_31 = "" : ti_32 = "" : ti_33 = "" : ti_34 = "" : ti_35 = "" : ti_36 = ""
    End Sub

    ''' <summary>
    ''' The report tags a GetFileElements call fills from the file: the date and time tags from the
    ''' start time (ti_YYYY 19xx from year 70 on, else 20xx), ti_1 to ti_36 the group names and, of an
    ''' active batch, ti_B its name, ti_L to ti_LLLL its lot number and ti_C1 to ti_C3 its comments;
    ''' without a batch ti_LL to ti_LLLL are zeros.
    ''' </summary>
    Friend Sub sub_SetFormatTags(ByVal lYear As Integer, ByVal lMonth As Integer, ByVal lDay As Integer, ByVal lHour As Integer, ByVal lMinute As Integer, ByVal lSecond As Integer,
                                 ByVal arGroupName() As String, ByVal lBatchFlag As Integer, ByVal sBatchName As String, ByVal lLotNo As Integer,
                                 ByVal sComment1 As String, ByVal sComment2 As String, ByVal sComment3 As String)
        ti_DD = lDay.ToString("00")
        ti_MM = lMonth.ToString("00")
        ti_YY = Right(lYear.ToString("00"), 2)
        ti_HH = lHour.ToString("00")
        ti__mm = lMinute.ToString("00")
        ti_SS = lSecond.ToString("00")
        ti_YYYY = IIf(Val(ti_YY) >= 70, "19" & ti_YY, "20" & ti_YY)
        sub_SetGroupTags(arGroupName)
        If lBatchFlag <> 0 Then
            ti_B = sBatchName
            ti_L = lLotNo.ToString
            ti_LL = lLotNo.ToString("00")
            ti_LLL = lLotNo.ToString("000")
            ti_LLLL = lLotNo.ToString("0000")
            ti_C1 = sComment1
            ti_C2 = sComment2
            ti_C3 = sComment3
        Else
            ti_LL = "00"
            ti_LLL = "000"
            ti_LLLL = "0000"
        End If
    End Sub

    ''' <summary>
    ''' ti_1 to ti_36 become the first 36 group names; tags without a group are empty.
    ''' </summary>
    Friend Sub sub_SetGroupTags(ByVal arGroupName() As String)
        Dim g() As String = Enumerable.Repeat("", 36).ToArray
        If arGroupName IsNot Nothing Then Array.Copy(arGroupName, g, Math.Min(arGroupName.Length, 36))
        ti_1 = g(0) : ti_2 = g(1) : ti_3 = g(2) : ti_4 = g(3) : ti_5 = g(4) : ti_6 = g(5) : ti_7 = g(6) : ti_8 = g(7) : ti_9 = g(8)
        ti_10 = g(9) : ti_11 = g(10) : ti_12 = g(11) : ti_13 = g(12) : ti_14 = g(13) : ti_15 = g(14) : ti_16 = g(15) : ti_17 = g(16) : ti_18 = g(17)
        ti_19 = g(18) : ti_20 = g(19) : ti_21 = g(20) : ti_22 = g(21) : ti_23 = g(22) : ti_24 = g(23) : ti_25 = g(24) : ti_26 = g(25) : ti_27 = g(26)
        ti_28 = g(27) : ti_29 = g(28) : ti_30 = g(29) : ti_31 = g(30) : ti_32 = g(31) : ti_33 = g(32) : ti_34 = g(33) : ti_35 = g(34) : ti_36 = g(35)
    End Sub

    ''' <summary>
    ''' The report tags as the two-column array of tag name and value that GetFileElements returns.
    ''' </summary>
    Friend Function fkt_FormatTags() As Array
        Return {{"ti_O", ti_O}, {"ti_B", ti_B}, {"ti_C", ti_C}, {"ti_C1", ti_C1}, {"ti_C2", ti_C2}, {"ti_C3", ti_C3}, {"ti_L", ti_L}, {"ti_LL", ti_LL}, {"ti_LLL", ti_LLL}, {"ti_LLLL", ti_LLLL}, {"ti_F", ti_F}, {"ti_DD", ti_DD}, {"ti_MM", ti_MM}, {"ti_YY", ti_YY}, {"ti_YYYY", ti_YYYY}, {"ti_HH", ti_HH}, {"ti__mm", ti__mm}, {"ti_SS", ti_SS}, {"ti_S", ti_S}, {"ti_1", ti_1}, {"ti_2", ti_2}, {"ti_3", ti_3}, {"ti_4", ti_4}, {"ti_5", ti_5}, {"ti_6", ti_6}, {"ti_7", ti_7}, {"ti_8", ti_8}, {"ti_9", ti_9}, {"ti_10", ti_10}, {"ti_11", ti_11}, {"ti_12", ti_12}, {"ti_13", ti_13}, {"ti_14", ti_14}, {"ti_15", ti_15}, {"ti_16", ti_16}, {"ti_17", ti_17}, {"ti_18", ti_18}, {"ti_19", ti_19}, {"ti_20", ti_20}, {"ti_21", ti_21}, {"ti_22", ti_22}, {"ti_23", ti_23}, {"ti_24", ti_24}, {"ti_25", ti_25}, {"ti_26", ti_26}, {"ti_27", ti_27}, {"ti_28", ti_28}, {"ti_29", ti_29}, {"ti_30", ti_30}, {"ti_31", ti_31}, {"ti_32", ti_32}, {"ti_33", ti_33}, {"ti_34", ti_34}, {"ti_35", ti_35}, {"ti_36", ti_36}, {"ti_R", ti_R}}
    End Function

    ''' <summary>
    ''' The name of a reader's file type by its last hex digit: 1 "Event data", 2 "Display data",
    ''' else the type in hex between dashes.
    ''' </summary>
    Friend Function fkt_FileTypeName(ByVal lFileType As Integer) As String
        Select Case Right(Hex(lFileType), 1)
            Case "1"
                Return "Event data"
            Case "2"
                Return "Display data"
            Case Else
                Return "-" & Hex(lFileType) & "-"
        End Select
    End Function

    ''' <summary>
    ''' Splits a millisecond count within the day of sStartDate into the time strings: 3,723,456
    ''' gives sTimeEasy 01:02:03 (long time format), sTimeMsec "456" and sTime "01:02:03.456";
    ''' sDate is sStartDate and sDateTime date and time. At one day or more the count restarts
    ''' at 0 on the next day, which is written back to dy_lTimeInMsec and sStartDate, so that
    ''' later calls go on from there.
    ''' </summary>
    Friend Function fkt_MsecToTime(ByRef dy_lTimeInMsec As Integer, ByRef dy_sStartDate As String, ByRef sDate As String, ByRef sTime As String,
                                   ByRef sTimeEasy As String, ByRef sTimeMsec As String, Optional ByRef sDateTime As String = "") As String
        If dy_lTimeInMsec >= 24 * 3600 * 1000 Then
            dy_lTimeInMsec = 0
            dy_sStartDate = CDate(dy_sStartDate).AddDays(1).ToShortDateString
        End If
        Dim iHH As Integer = dy_lTimeInMsec \ (3600 * 1000)
        Dim iMM As Integer = (dy_lTimeInMsec \ (60 * 1000)) Mod 60
        Dim iSS As Integer = (dy_lTimeInMsec \ 1000) Mod 60
        sDate = dy_sStartDate
        sTimeMsec = (dy_lTimeInMsec Mod 1000).ToString("000")
        sTimeEasy = TimeSerial(iHH, iMM, iSS).ToLongTimeString
        sTime = sTimeEasy & "." & sTimeMsec
        sDateTime = sDate & " " & sTimeEasy
        Return ""
    End Function

End Module
