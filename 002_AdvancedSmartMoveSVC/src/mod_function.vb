''' <summary>
''' Startup and shared helpers for the service. fkt_MainRead calls fkt_ReadVersion to fill program
''' paths and names, hands the executable's base name and the current log mask to clsLog, and then
''' calls fkt_ReadIniSettings, which depends on the folder and program name set just before. Licence
''' data sits in a .crc INI file in the common application data folder: c1 holds the password, c2
''' the serial and c3 the name. fkt_SerialCheckOK reads that file when it is not given a serial and
''' a name, checks the serial against each product ID and turns the option bits into global flags.
''' Status lines go to one INI file through one lock, and the remaining helpers parse command-line
''' switches, open documents, wait in a loop and edit a window's system menu.
''' </summary>
Module mod_function
    Public gl_sServiceName As String = "AdvancedSmartMoveSVC"
    Public gl_sPrgName As String
    Public gl_sPasswordTmp As String
    Public gl_sPassword As String
    Public gl_bPasswordLock As String = False

    'https://www.pinvoke.net/default.aspx/user32.RemoveMenu
    Private Const MF_BYPOSITION As Integer = &H400
    Private Const MF_REMOVE As Integer = &H1000
    Private Const MF_DISABLED As Integer = &H2
    ''' <summary>
    ''' These user32 declarations are private to the module and are used only by DisableCloseButton
    ''' and EnableCloseButton.
    ''' </summary>
    Private Declare Function RemoveMenu Lib "user32" (ByVal hMenu As IntPtr, ByVal nPosition As Integer, ByVal wFlags As Integer) As IntPtr
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    Private Declare Function GetMenuItemCount Lib "user32" (ByVal hMenu As IntPtr) As Integer
    Private Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As IntPtr) As Boolean


    ''' <summary>
    ''' Shell the Document fiel with an Application or ProgID
    ''' </summary>
    ''' <param name="DocumentFile">Text, the Document file to open.</param>
    ''' <param name="ProgramFile">Text Optional, the program to Shell the Document with. If empty ("") the default application for the file will be opened, else can be a complete path or an ProgID and works only on .Net2.0 else only for complete path.</param>
    ''' <returns>Boolean, True if it worked else False and prints the error.</returns>
    ''' <remarks></remarks>
    Public Function OpenDocument(ByVal DocumentFile As String, Optional ByVal ProgramFile As String = "") As Boolean
        Try
            ' In VB an empty string compares equal to Nothing, so the default "" also takes this
            ' branch and the document path itself is passed to Process.Start.
            If ProgramFile = Nothing Then
                Process.Start(DocumentFile)
            Else
                Dim PrIn As New ProcessStartInfo
                With PrIn
                    If ProgramFile <> Nothing Then .FileName = ProgramFile
                    ' The path is wrapped in quotes so that a path containing spaces reaches the
                    ' program as one argument.
                    .Arguments = """" & DocumentFile & """"
                    .Verb = "open"
                End With
                Process.Start(PrIn)
            End If
            Return True
        Catch ex As Exception
            ' Any failure, such as a missing file or program, is shown in a message box and
            ' returned as False instead of being thrown.
            MsgBox(ex.Message)
            Return False
        End Try
    End Function
    Public Sub Wait(ByVal PMillseconds As Integer)
        'Wait Procedure: Wait as long as many miliSeconds	
        '-----------------------------------------
        'Takes one Integer, so to function with Timer
        'Waits for as long as many Seconds as given	

        'Needs Nothing
        '----------------------------------------


        Dim dloopEndinMillseconds As Date = Now 'Set Starttime
        Dim dloopActualTimeinMillseconds As DateTime
        dloopEndinMillseconds = dloopEndinMillseconds.AddMilliseconds(PMillseconds) 'Set Endtime

        Dim DoLoop As Boolean = False
        ' Now is checked again and again without sleeping or yielding, so the thread stays
        ' occupied for the whole wait; with 0 or a negative value the loop ends on the first check
        ' after the start time.
        While DoLoop = False 'Starts Loop
            dloopActualTimeinMillseconds = Now   'Set actual time
            If dloopActualTimeinMillseconds > dloopEndinMillseconds Then DoLoop = True 'If endtime is reached --> DoLoop ends
        End While
        dloopActualTimeinMillseconds = Nothing 'reset vars
        dloopEndinMillseconds = Nothing	 'reset vars
    End Sub
    ''' <summary>
    ''' The order matters: the log name comes from gl_sExeName, and the INI paths come from
    ''' gl_sPathAllUserApplication and gl_sPrgName, all of which fkt_ReadVersion sets. Its result is
    ''' overwritten, so only the INI step's 0 or 1 is returned.
    ''' </summary>
    Public Function fkt_MainRead() As Integer
        Dim result As Integer

        'Reads General Settings
        result = fkt_ReadVersion()

        'Eventlog Start Strings
        Dim dy_ArrayStr() As String = Split(gl_sExeName, ".", , CompareMethod.Binary)
        ' Index 0 is the part before the first dot, e.g. "AdvancedSmartMoveSVC.exe" gives
        ' "AdvancedSmartMoveSVC". If gl_sExeName is still "", Split returns one empty element, so
        ' index 0 still exists.
        clsLog.ApplicationName = dy_ArrayStr(0)
        ' The mask set here is the default value from before the INI read, so log calls made while
        ' reading the INI are filtered by it.
        clsLog.EventlogRateBit = gl_sEventlogRate

        'Read Ini File
        result = fkt_ReadIniSettings(True)

        Return result
    End Function
    Public Function fkt_ReadVersion() As Integer
        ' dy_iErrLine records the last step reached so the catch block can report where the
        ' failure happened; an exception while creating the folder leaves 120 and is logged as
        ' "Error line: 120".
        Dim dy_iErrLine As Integer = 10
        Try
            'to full Appthisinformations 
            dy_iErrLine = 30
            Dim ThisApp As New cls_ThisApp

            dy_iErrLine = 40
            gl_sPathApplication = ThisApp.AppPath
            dy_iErrLine = 50
            gl_sExeName = ThisApp.ExeName
            dy_iErrLine = 60
            gl_sPrgName = "AdvancedSmartMove"
            dy_iErrLine = 70
            gl_sExeVersion = ThisApp.ExeVersion
            dy_iErrLine = 80
            gl_sLocalPCName = ThisApp.LocalPCName

            'To full Commonappdirektory Informations
            dy_iErrLine = 90
            gl_sPathAllUserApplication = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            dy_iErrLine = 100
            ' The trailing backslash is needed because callers add file names straight onto this
            ' path, as in gl_sPathAllUserApplication & gl_sPrgName & ".ini".
            gl_sPathAllUserApplication = gl_sPathAllUserApplication & "\" & gl_sPrgName & "\"
            dy_iErrLine = 110
            ' The folder is created on first run so that the later INI and .crc writes have a
            ' place to go.
            If Not System.IO.Directory.Exists(gl_sPathAllUserApplication) Then
                dy_iErrLine = 120
                System.IO.Directory.CreateDirectory(gl_sPathAllUserApplication)
                dy_iErrLine = 130
            End If
            dy_iErrLine = 140

        Catch ex As Exception
            'Error
            Dim dy_iErrLineTry As Integer = dy_iErrLine
            ' The step number is copied before the handler reuses dy_iErrLine, so the message
            ' names the failing step inside the Try block and not one of the handler's own steps.
            dy_iErrLine = 284
            gl_iErrorCounter = gl_iErrorCounter + 1
            dy_iErrLine = 285
            dy_sErrorMessage = "Error Counter: " & gl_iErrorCounter & vbNewLine

            'Error Handling Ausgabe
            dy_iErrLine = 150
            dy_sErrorMessage &= "Error line: " & dy_iErrLineTry
            ' gl_sLastError keeps the timestamp, the counter, the step and the full exception text
            ' for later reading, while the event log gets the message without the timestamp.
            gl_sLastError = Now.ToString
            gl_sLastError = gl_sLastError & dy_sErrorMessage & vbNewLine & ex.ToString
            dy_iErrLine = 160
            clsLog.Eventlog("AdvancedSmartMoveSVC.mod_function.fkt_ReadVersion" & vbNewLine & dy_sErrorMessage & vbNewLine & ex.ToString, 0, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
            Return 1
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' The INI step of fkt_MainRead, once fkt_ReadVersion has set the data folder and program name:
    ''' points gl_sIniFile and gl_sFileStatus into that folder and takes the log mask from
    ''' [Settings] EventlogRateBit (keeping the value so far when the key is missing). Returns 0, or
    ''' 1 after the exception has been logged.
    ''' </summary>
    Public Function fkt_ReadIniSettings(ByVal bInit As Boolean) As Integer
        Try
            gl_sIniFile = gl_sPathAllUserApplication & gl_sPrgName & ".ini"
            gl_sFileStatus = gl_sPathAllUserApplication & "Status.ini"
            gl_sEventlogRate = clsFU.INIRead(gl_sIniFile, "Settings", "EventlogRateBit", gl_sEventlogRate)
            clsLog.EventlogRateBit = gl_sEventlogRate
        Catch ex As Exception
            clsLog.Eventlog("AdvancedSmartMoveSVC.mod_function.fkt_ReadIniSettings" & vbNewLine & ex.ToString, 0, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, False)
            Return 1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' One lock object is shared by every project's status write, so writes for different projects
    ''' also wait on each other. It is private, so only fkt_setstatus can take it.
    ''' </summary>
    Private ReadOnly gl_oStatusLock As New Object

    ''' <summary>
    ''' Writes sText as the status line of the item's project (section sProjectName, key Status)
    ''' into the status file gl_sFileStatus. Returns 0, or 1 when the file cannot be written.
    ''' </summary>
    Public Function fkt_setstatus(ByVal dy_Item As cls_ListScanRoutineData, ByVal sText As String) As Integer
        Return fkt_setstatus(dy_Item.sProjectName, sText)
    End Function

    ''' <summary>
    ''' This overload does the same for converter stack items and forwards only the project name.
    ''' </summary>
    Public Function fkt_setstatus(ByVal dy_Item As cls_ListConvertFileStack, ByVal sText As String) As Integer
        Return fkt_setstatus(dy_Item.sProjectName, sText)
    End Function

    ''' <summary>
    ''' Scan and converter threads report at the same time, so the file is written by one at a time.
    ''' </summary>
    Private Function fkt_setstatus(ByVal sProjectName As String, ByVal sText As String) As Integer
        Try
            SyncLock gl_oStatusLock
                ' Each call replaces only the Status key in the project's section, so the text
                ' from the most recent caller is the one that stays.
                clsFU.INIWrite(gl_sFileStatus, sProjectName, "Status", sText)
            End SyncLock
        Catch ex As Exception
            ' A write failure is not logged; callers only see the return value 1.
            Return 1
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Two entries are removed by position, counting from the end: with 7 items, position 6 goes
    ''' first and then position 5. Passing False to GetSystemMenu edits the window's own copy of the
    ''' menu.
    ''' </summary>
    Public Sub DisableCloseButton(ByVal hwnd As IntPtr)
        Dim hmenu As IntPtr = GetSystemMenu(hwnd, False)
        Dim menuItemCount As Integer = GetMenuItemCount(hmenu)
        RemoveMenu(hmenu, menuItemCount - 1, MF_DISABLED Or MF_BYPOSITION)
        RemoveMenu(hmenu, menuItemCount - 2, MF_DISABLED Or MF_BYPOSITION)
        DrawMenuBar(hwnd)
    End Sub
    Public Sub EnableCloseButton(ByVal hwnd As IntPtr)
        ' Passing True asks Windows to put the window menu back to its default state, which brings
        ' back the entries removed by DisableCloseButton.
        Dim hmenu As IntPtr = GetSystemMenu(hwnd, True)
        Dim menuItemCount As Integer = GetMenuItemCount(hmenu)
        RemoveMenu(hmenu, menuItemCount - 1, MF_BYPOSITION)
        DrawMenuBar(hwnd)
    End Sub
    Public Function fkt_PasswortSave(ByVal dy_sPassword As String) As Boolean
        Dim dyPathFileName As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"
        ' The argument is stored as given, and an exception from INIWrite reaches the caller
        ' instead of becoming False.
        Call clsFU.INIWrite(dyPathFileName, "crypt", "c1", dy_sPassword)

        Return True
    End Function

    Public Function fkt_PasswortRead() As Boolean
        Dim result As Boolean = False
        Dim dyPathFileName As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"
        ' A missing file or key yields "", and the function then returns False.
        gl_sPassword = clsFU.INIRead(dyPathFileName, "crypt", "c1", "")
        If gl_sPassword.Length > 0 Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    Public Function fkt_SerialSave(ByVal dy_sSerial As String, ByVal dy_sName As String) As Boolean
        Dim dyPathFileName As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"
        Call clsFU.INIWrite(dyPathFileName, "crypt", "c2", dy_sSerial)
        Call clsFU.INIWrite(dyPathFileName, "crypt", "c3", dy_sName)
        Return True
    End Function

    ''' <summary>
    ''' The result depends only on the serial, so an empty name still gives True.
    ''' </summary>
    Public Function fkt_SerialRead() As Boolean
        Dim result As Boolean = False
        Dim dyPathFileName As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"
        gl_sLicenceSerialno = clsFU.INIRead(dyPathFileName, "crypt", "c2", "")
        gl_sLicenceName = clsFU.INIRead(dyPathFileName, "crypt", "c3", "")
        If gl_sLicenceSerialno.Length > 0 Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' The globals are first set to the arguments. If either argument is empty, both are replaced
    ''' from the .crc file, and a missing serial ends the check with False. checklic is then tried
    ''' for every product ID, and a return of 0 for any one of them sets flag while the remaining
    ''' IDs are still tried.
    ''' </summary>
    Public Function fkt_SerialCheckOK(ByVal dDate As DateTime, Optional ByVal sSerial As String = "", Optional ByVal sName As String = "") As Boolean
        Dim cntSerial As Integer
        Dim lic As yadvlic.cls_mainLic
        Dim flag As Boolean = False

        gl_sLicenceSerialno = sSerial
        gl_sLicenceName = sName

        ' fkt_main passes two empty strings, so at startup this path always loads the serial and
        ' name from the file.
        If sSerial.Length = 0 Or sName.Length = 0 Then
            If fkt_SerialRead() = False Then Return False
        End If

        lic = New yadvlic.cls_mainLic

        For cntSerial = 0 To gl_sLicenceProgID.Length - 1

            If lic.checklic(gl_sLicenceName, gl_sLicenceProgID(cntSerial), gl_sLicenceSerialno, gl_sLicenceSerialnoCry, gl_iLicenceOptionen, gl_sLicenceDate) = 0 Then
                flag = True
            End If
        Next

        ' A BitArray built from one Integer has 32 bits with bit 0 as the lowest, and only bits 0
        ' to 5 are read. For example, gl_iLicenceOptionen = 5 (binary 101) sets gl_bLicence90Days
        ' and gl_bLicenceOption3 to True and the other four to False.
        Dim optCheck As New BitArray(New Integer() {gl_iLicenceOptionen})

        ' loop through each bit of the integer variable 
        For cntSerial = 0 To optCheck.Count - 1
            Select Case cntSerial
                Case 0
                    gl_bLicence90Days = optCheck(cntSerial)
                Case 1
                    gl_bLicenceOneProject = optCheck(cntSerial)
                Case 2
                    gl_bLicenceOption3 = optCheck(cntSerial)
                Case 3
                    gl_bLicenceOption4 = optCheck(cntSerial)
                Case 4
                    gl_bLicenceOption5 = optCheck(cntSerial)
                Case 5
                    gl_bLicenceWelbetorOnly = optCheck(cntSerial)
            End Select
        Next

        'Check Expiration Date
        If gl_bLicence90Days Then
            Dim dExpireDate As Date
            ' The first six characters are read as yymmdd, with "20" placed before the year pair.
            ' The string needs at least six characters, or Substring throws and the exception
            ' reaches the caller.
            dExpireDate = CDate(String.Format(CDate("20" & gl_sLicenceDate.Substring(0, 2) & "/" & gl_sLicenceDate.Substring(2, 2) & "/" & gl_sLicenceDate.Substring(4, 2)), "short date"))
            ' A difference of 0 or more days means the licence is valid through the expiry day
            ' itself. When the 90-day bit is set, this date result replaces whatever the checklic
            ' loop produced.
            If DateDiff("d", dDate, dExpireDate) > -1 Then
                flag = True
            Else
                flag = False
            End If
        End If

        Return flag
    End Function

    ''' <summary>
    ''' Process Command Arguments From Start
    ''' </summary>
    ''' <param name="cmdArgs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ProcessCommandArgs(cmdArgs As String()) As Boolean
        Dim dy_iErrLine As Integer = 10

        Dim i As Integer
        dy_iErrLine = 20
        ' A missing argument array returns False without logging anything.
        If IsNothing(cmdArgs) Then
            dy_iErrLine = 30
            Return False
        End If

        dy_iErrLine = 50
        Try

            dy_iErrLine = 60
            For i = 0 To UBound(cmdArgs)
                dy_iErrLine = 70
                ' The first matching case wins. The prefixes are compared after upper-casing and
                ' trimming, so "/debug", " /DEBUG" and "/DEBUGX" all set gl_bCommandDebug.
                Select Case True
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 18) = "/STARTSFROMSERVICE"
                        gl_bCommandStartsFromService = True
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 6) = "/DEBUG"
                        gl_bCommandDebug = True
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 14) = "/CONFIGURATION"
                        gl_bCommandConfig = True
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 9) = "/NOSPLASH"
                        gl_bCommandNoSplash = True
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 8) = "/SOURCE:"
                        ' The value is cut from the argument in its original case after the
                        ' 8-character prefix and then trimmed, so "/source: in.txt" gives
                        ' "in.txt"; a later /SOURCE: argument overwrites an earlier one.
                        gl_sCommandSourceFile = Trim(Mid(cmdArgs(i), 9))
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 8) = "/TARGET:"
                        gl_sCommandTargetFile = Trim(Mid(cmdArgs(i), 9))
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 11) = "/SUBFOLDER:"
                        gl_sCommandSubfolder = Trim(Mid(cmdArgs(i), 12))
                    Case Mid(Trim(cmdArgs(i).ToUpper), 1, 9) = "/PROJECT:"
                        gl_sCommandProject = Trim(Mid(cmdArgs(i), 10))
                        dy_iErrLine = 90
                    Case Else
                        ' Any other argument that names an existing file becomes the source file,
                        ' and later ones overwrite earlier ones, including a value set by
                        ' /SOURCE:.
                        If clsFU.FileExists(cmdArgs(i)) Then gl_sCommandSourceFile = cmdArgs(i)
                        dy_iErrLine = 100
                End Select

                dy_iErrLine = 110
            Next i

            dy_iErrLine = 120

        Catch ex As Exception
            'Error Handling Ausgabe
            dy_sErrorMessage = "Error line: " & dy_iErrLine
            ' The log entry records the step number reached, and the call returns False; arguments
            ' before the failing one have already been applied to the globals.
            clsLog.Eventlog("AdvancedSmartMoveSVC.mod_function.ProcessCommandArgs" & vbNewLine & dy_sErrorMessage & vbNewLine & ex.ToString, 0, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)

            dy_iErrLine = 150
            Return False
        End Try
        Return True

    End Function
End Module
