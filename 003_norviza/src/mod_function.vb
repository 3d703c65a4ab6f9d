' Shared helpers for the program: opening a document through the shell or a chosen program,
' startup initialization, hex and text conversion, decimal formatting and a date range check.
' sub_init has to run first. It calls fkt_ReadVersion to fill the path, name and version globals
' of mod_globalvariable, then gives the shared clsLog its defaults from them and takes a snapshot
' of the PC time zone into the UTC globals through clstimezone. Each Try builds a StringBuilder
' headed by the routine's name. On an exception it adds the label reached and the exception text,
' then writes it to the event log through clsLog.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Globalization

Imports System.Security.Permissions

Module mod_function


    ''' <summary>
    ''' Set by fkt_ReadVersion from cls_ThisApp and used there to name the all-users data folder.
    ''' </summary>
    Friend gl_sPrgName As String
    Friend gl_sPasswordTmp As String
    Friend gl_sPassword As String
    Friend gl_sServiceName As String = "AdvRptSvc"                  '05072024 MUSS als war in config der SELBE NAME hinterlegt sein !!!!! (Prj.t_Config)

    Friend gl_bPasswordLock As String = False
    ''' <summary>
    ''' mod_globalvariable declares its own field of this name, starting at 0. Code in this module
    ''' reads this one, so sub_init gives clsLog a rate of 9.
    ''' </summary>
    Friend gl_iEventlogRate As Integer = 9                      'windows eventlog

    ''' <summary>
    ''' The Eventlog calls in this module pass cls_LogEvents.EventPriority, a separate enum, not
    ''' this one.
    ''' </summary>
    Friend Enum EventPriority
        Events0Main = 0
        Events1Middle = 1
        Events2OPC = 2
        Events3Redundance = 3
        Events9All = 9
    End Enum

    ''' <summary>
    ''' Returns True once Process.Start returns without an exception, and False after logging the
    ''' failure. The default empty ProgramFile equals Nothing in a VB string comparison, so the
    ''' document is then handed to the shell and opened by its associated program. Otherwise
    ''' ProgramFile runs with the document path wrapped in double quotes, so a path with spaces
    ''' stays one argument.
    ''' </summary>
    Friend Function OpenDocument(ByVal DocumentFile As String, Optional ByVal ProgramFile As String = "") As Boolean

        ' The header and both arguments are written before the Try, so a failed start is logged
        ' together with the file names involved.
        Dim sErrorDescription As New System.Text.StringBuilder
        sErrorDescription.Append("mod_function.OpenDocument").AppendLine()
        sErrorDescription.Append("DocumentFile:" & DocumentFile).AppendLine()
        sErrorDescription.Append("ProgramFile:" & ProgramFile).AppendLine()

10:     Try
20:         If ProgramFile = Nothing Then
30:             Process.Start(DocumentFile)
40:
            Else
50:             Dim psiDocument As New ProcessStartInfo
60:             With psiDocument
70:                 If ProgramFile <> Nothing Then
80:                     .FileName = ProgramFile
90:
                    End If
100:                .Arguments = """" & DocumentFile & """"
110:                .Verb = "open"
120:
                End With
130:            Process.Start(psiDocument)
140:
            End If
150:        OpenDocument = True

        Catch excError As Exception
            ' Err.Erl is the numeric label of the last labelled statement reached, which shows how
            ' far the Try got before throwing.
            sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
            sErrorDescription.Append(excError.ToString).AppendLine()
            sErrorDescription.Append(excError.Message).AppendLine()

            clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
180:        OpenDocument = False

        End Try

    End Function

    ''' <summary>
    ''' Order matters here: fkt_ReadVersion must fill gl_sPathAllUserApplication before it can
    ''' become clsLog's default path. Each clsLog setting is overwritten only while it is empty or
    ''' negative, so values already set on clsLog are kept. The time zone globals are a snapshot
    ''' taken at this call.
    ''' </summary>
    Friend Sub sub_init()

10:     Dim sErrorDescription As New System.Text.StringBuilder

20:     sErrorDescription.Append("mod_function.sub_init").AppendLine()

30:     Try

40:         Call fkt_ReadVersion()

            '-------------------------------

            'LOG -----------------
70:         If clsLog.ApplicationName.Length = 0 Then clsLog.ApplicationName = "norviza"
80:         If clsLog.PathAllUserApplication.Length = 0 Then clsLog.PathAllUserApplication = gl_sPathAllUserApplication
90:         If clsLog.EventlogRate < 0 Then clsLog.EventlogRate = gl_iEventlogRate


100:        gl_dtPCCurrentUTC = clstimezone.GetPCCurrentUTC_DateTime                        '15.06.2015
110:        gl_iPCCurrentOffset = clstimezone.GetPCCurrentUTCOffset
120:        gl_dtPCCurrentTimeZone = clstimezone.GetPCCurrentTimeZone                       '15.12.2022
130:        gl_bPCDaylightSavingTimeIsSet = clstimezone.GetPCDaylightSavingTimeIsSet        '15.06.2015
140:        gl_sPCCurTimeZoneName = clstimezone.GetPCCurrentTimeZoneName                    '16.06.2015
150:

        Catch excError As Exception
            ' ------------------------------
160:        sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
170:        sErrorDescription.Append(excError.ToString).AppendLine()


180:        clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
190:

        End Try

    End Sub


    ''' <summary>
    ''' The result is set to True before any other step. It stays True even when a later step
    ''' throws, so failures show only in the event log.
    ''' </summary>
    Public Function fkt_ReadVersion() As Boolean

        Dim sErrorDescription As New System.Text.StringBuilder
        sErrorDescription.Append("mod_function.fkt_ReadVersion").AppendLine()


        ' gl_sPathAllUserApplication ends up as the common application data folder, then the
        ' program name, then a trailing backslash, so file names can be appended to it directly.
        Try
10:         fkt_ReadVersion = True
            'Erfassung der Version of this program
20:         Dim clsThisApp As New cls_ThisApp
30:         Dim clsFileUtilities As New cls_FileUtilities


40:         gl_sPathApplication = clsFU.AddBackSlash(clsThisApp.AppPath)    ' has to end by "\"

50:         gl_sAppExeName = clsFileUtilities.FileOnly(clsThisApp.ExeName, True)    'its name
60:         gl_sExeName = clsThisApp.ExeName                                        'its name + path
70:         gl_sPrgName = clsThisApp.PrgName
80:         gl_sExeVersion = clsThisApp.ExeVersion
90:         gl_sLocalPCName = clsThisApp.LocalPCName

100:        gl_bAdmin = clsFileUtilities.isAdministrator

110:        gl_sPathAllUserApplication = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)      'LogEvents: ..\C:\ProgramData
120:        gl_sPathAllUserApplication = gl_sPathAllUserApplication & "\" & gl_sPrgName & "\"                 'Userverzeichnis Programmdaten anlegen


        Catch xExc As Exception

            sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
            sErrorDescription.Append(xExc.ToString).AppendLine()


            clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

        End Try
    End Function

#Region "DL350 file reader function"
    ''' <summary>
    ''' Two hex digits per character: "AB" gives "4142" and a tab "09". Over 32767 characters
    ''' CShort overflows.
    ''' </summary>
    Friend Function fkt_ASCIItoHEX(ByRef strText As String) As String
        'Natel ? auftrennen in Byte
        fkt_ASCIItoHEX = ""
        ' With an empty string the loop body never runs and the result is empty. Mid counts from
        ' 1.
        For intZaehler As Short = 1 To CShort(Len(strText))
            ' PadLeft only widens a one-digit code. A code with more than two hex digits is kept
            ' whole, so the two-digit pairs that fkt_HEXtoASCII reads no longer line up.
            fkt_ASCIItoHEX = fkt_ASCIItoHEX & (Hex(Asc(Mid(strText, intZaehler, 1)))).PadLeft(2, "0"c)
        Next
    End Function
    ''' <summary>
    ''' Reverses fkt_ASCIItoHEX two digits at a time: "4142" gives "AB". With an odd length the last
    ''' digit is read alone, so "414" gives "A" followed by Chr(4). A pair that is not hex makes
    ''' CInt throw.
    ''' </summary>
    Friend Function fkt_HEXtoASCII(ByVal strText As String) As String
        fkt_HEXtoASCII = ""
        ' Hex ? auftrennen in Byte
        For intZaehler As Short = 1 To CShort(Len(strText)) Step 2
            fkt_HEXtoASCII = fkt_HEXtoASCII & Chr(CInt("&H" & (Mid(strText, intZaehler, 2))))
        Next
    End Function

#End Region

#Region "Function format values"

    ''' <summary>
    ''' Both "." and "," become the separator, so a group mark is not kept apart: with "," as the
    ''' separator, "1.234,5" becomes "1,234,5". sValue is ByRef, so the caller's variable changes as
    ''' well. An empty sDecSeparator means the current culture's number separator.
    ''' </summary>
    Friend Function ReplaceDec(ByRef sValue As String, Optional sDecSeparator As String = "") As String
        If sDecSeparator.Length = 0 Then
            sDecSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End If
        sValue = sValue.Replace(".", sDecSeparator)
        sValue = sValue.Replace(",", sDecSeparator)
        Return sValue
    End Function

    ''' <summary>
    ''' Shifts iValue right by iNachKommastellen digits and formats it with exactly that many
    ''' decimals in the current culture: 12345 with 2 gives "123.45" where "." is the separator. A
    ''' width in iVorkommazahlen zero-pads the integer part: 12345, 2, 5 gives "00123,45", and -5,
    ''' 2, 3 goes "-0.05" to "-0" and "05", giving "-000,05".
    ''' </summary>
    Friend Function SetCommaAndFormat(ByRef iValue As Integer, ByVal iNachKommastellen As Integer, Optional iVorkommazahlen As Integer = 0) As String
        Dim dCommaValue As Decimal
        Dim sCommaValue As String
        ' The division runs in Double before CDec, so small binary errors can appear; the F format
        ' then rounds to the requested decimals.
        dCommaValue = CDec(iValue / Math.Pow(10, iNachKommastellen))
        sCommaValue = String.Format("{0:F" & iNachKommastellen.ToString() & "}", dCommaValue)
        If iVorkommazahlen > 0 Then
            Dim sDeciSignal As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim arParts As String() = sCommaValue.Split(sDeciSignal)
            ' Always joined with ","; with no decimal places there is no arParts(1) and no ",".
            ' "-0" converts to 0, so its sign is put back by hand.
            sCommaValue = If(arParts(0) = "-0", "-", "") & String.Format("{0:D" & iVorkommazahlen.ToString() & "}", Convert.ToInt32(arParts(0))) & If(arParts.Length > 1, "," & arParts(1), "")
        End If
        Return sCommaValue
    End Function

    ''' <summary>
    ''' 1234 with 2 gives 12.34. A negative count multiplies instead, so 5 with -1 gives 50.
    ''' </summary>
    Friend Function AddDecimal(ByVal dValue As Double, ByVal iNachKommastellen As Integer) As Double
        Dim dCommaValue As Double
        dCommaValue = dValue / Math.Pow(10, iNachKommastellen)
        Return dCommaValue
    End Function
#End Region

#Region "Functions time "

    ''' <summary>
    ''' Equal start and end dates are allowed; only an end before the start throws. With icl True
    ''' the bounds count as inside: a dt equal to startDate gives True, and False when icl is False.
    ''' </summary>
    Public Function fkt_IsDateBetween(ByVal dt As Date, ByVal startDate As Date, ByVal endDate As Date, Optional ByVal icl As Boolean = True) As Boolean

        If endDate < startDate Then
            Throw New ArgumentException("startDate > endDate")
        End If

        If icl Then
            Return dt >= startDate AndAlso dt <= endDate
        Else
            Return dt > startDate AndAlso dt < endDate
        End If

    End Function



#End Region

End Module
