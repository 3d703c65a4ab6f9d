Imports System.Text

''' <summary>
''' Helpers the recorder readers share: text filters for the native buffers, the reset of the
''' report tags, the split of a millisecond count into the time strings and the ListBox display of
''' a file's info.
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
