Imports System.Security.Principal

Module mod_function

    ''' <summary>
    ''' The service the program controls; /SERVICENAME: replaces it.
    ''' </summary>
    Public gl_sServiceName As String = "AdvancedSmartMoveSVC"
    ''' <summary>
    ''' Password of the saved service account.
    ''' </summary>
    Public gl_sPassword As String = ""

    ''' <summary>
    ''' Reads what the program knows before the command line: its folder, version, this PC's name,
    ''' the log name, the data folder and whether the user is an administrator. Returns 0, or 1
    ''' after logging an exception.
    ''' </summary>
    Public Function fkt_MainRead() As Integer
        Dim dy_sFlowMessage As New System.Text.StringBuilder
        dy_sFlowMessage.Append("mod_function.fkt_MainRead").AppendLine()
10:     Try
20:         Dim ThisApp As New cls_ThisApp
30:         gl_sPathApplication = ThisApp.AppPath
40:         gl_sExeVersion = ThisApp.ExeVersion
50:         gl_sLocalPCName = ThisApp.LocalPCName
60:         clsLog.ApplicationName = ThisApp.PrgName

70:         gl_sPathAllUserApplication = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ThisApp.PrgName & "\"
80:         If clsFU.FolderExists(gl_sPathAllUserApplication) = False Then clsFU.CreatePath(gl_sPathAllUserApplication)

            ' The command line needs the right before any window checks it.
90:         gl_bAdmin = New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
100:        Return 0
        Catch ex As Exception
            dy_sFlowMessage.Append("Error line: " & Err.Erl()).AppendLine()
            dy_sFlowMessage.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Reads the switches of the command line (item 0, the program itself, is skipped). Prefixes
    ''' match without regard to case; a value may be wrapped in double quotes. Unknown arguments
    ''' are ignored. Returns True only when at least one switch was recognised besides the two folder
    ''' options, which need no service name.
    ''' </summary>
    Friend Function ProcessCommandArgs(cmdArgs As String()) As Boolean
        Dim dy_bFound As Boolean = False
        If IsNothing(cmdArgs) Then Return False

        Try
            For i As Integer = 1 To UBound(cmdArgs)
                Dim dy_sArg As String = Trim(cmdArgs(i))
                Select Case True
                    Case dy_sArg.ToUpper.StartsWith("/SERVICENAME:")
                        gl_sCommandServiceName = fkt_CommandValue(dy_sArg)
                    Case dy_sArg.ToUpper.StartsWith("/REMOTEPC:")
                        gl_sCommandRemotePC = fkt_CommandValue(dy_sArg)
                    Case dy_sArg.ToUpper.StartsWith("/PATHEXENAME:")
                        gl_sCommandPathExeName = fkt_CommandValue(dy_sArg)
                    Case dy_sArg.ToUpper.StartsWith("/USERNAME:")
                        gl_sCommandUsername = fkt_CommandValue(dy_sArg)
                    Case dy_sArg.ToUpper.StartsWith("/PASSWORT:")
                        gl_sCommandPasswort = fkt_CommandValue(dy_sArg)
                    Case dy_sArg.ToUpper.StartsWith("/CREATEPATH:")
                        gl_sCommandCreatePath = fkt_CommandValue(dy_sArg)
                        Continue For
                    Case dy_sArg.ToUpper.StartsWith("/INSTALL")
                        gl_bCommandInstall = True
                    Case dy_sArg.ToUpper.StartsWith("/UNINSTALL")
                        gl_bCommandUnInstall = True
                    Case dy_sArg.ToUpper.StartsWith("/STOP")
                        gl_bCommandSTOP = True
                    Case dy_sArg.ToUpper.StartsWith("/STARTSVC")
                        gl_bCommandSTARTSVC = True
                    Case dy_sArg.ToUpper.StartsWith("/RESTART")
                        gl_bCommandRestart = True
                    Case dy_sArg.ToUpper.StartsWith("/CREATESYSTEMDESKTOP")
                        gl_bCommandCreateSystemDesktop = True
                        Continue For
                    Case dy_sArg.ToUpper.StartsWith("/DEBUG")
                        gl_bCommandDebug = True
                    Case Else
                        Continue For
                End Select
                dy_bFound = True
            Next i
        Catch ex As Exception
            dy_sErrorMessage = "Error line: " & Err.Erl
            clsLog.Eventlog("AdvancedSVCCtrl.mod_function.ProcessCommandArgs", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            Return False
        End Try
        Return dy_bFound
    End Function

    ''' <summary>
    ''' The text after the first colon of a switch, without one pair of surrounding double quotes:
    ''' "/SERVICENAME:""A B""" gives "A B".
    ''' </summary>
    Private Function fkt_CommandValue(ByVal sArg As String) As String
        Dim dy_sValue As String = Trim(Mid(sArg, InStr(sArg, ":") + 1))
        If dy_sValue.Length >= 2 AndAlso dy_sValue.StartsWith("""") AndAlso dy_sValue.EndsWith("""") Then dy_sValue = dy_sValue.Substring(1, dy_sValue.Length - 2)
        Return dy_sValue
    End Function

    ''' <summary>
    ''' The service account is kept per service in the INI file &lt;data folder&gt;\AdvancedSVCCtrl.crc,
    ''' section = service name, keys "user" and "password". Missing values read as "".
    ''' </summary>
    Public Sub fkt_ServiceUserRead(ByRef sUser As String, ByRef sPassword As String)
        sUser = clsFU.INIRead(fkt_ServiceUserFile(), gl_sServiceName, "user", "")
        sPassword = clsFU.INIRead(fkt_ServiceUserFile(), gl_sServiceName, "password", "")
    End Sub

    Public Sub fkt_ServiceUserSave(ByVal sUser As String, ByVal sPassword As String)
        clsFU.INIWrite(fkt_ServiceUserFile(), gl_sServiceName, "user", sUser)
        clsFU.INIWrite(fkt_ServiceUserFile(), gl_sServiceName, "password", sPassword)
    End Sub

    Private Function fkt_ServiceUserFile() As String
        Return gl_sPathAllUserApplication & "AdvancedSVCCtrl.crc"
    End Function

    ''' <summary>
    ''' Text for the status label: the state of sServiceName on sHosts, "not installed", or
    ''' "no connection" when the host's service manager cannot be asked. sStatus is not used.
    ''' </summary>
    Public Function fkt_getServiceStatus(ByVal sServiceName As String, ByVal sHosts As String, ByVal sStatus As String) As String
        Try
            Dim dy_cCheck As New ClsServiceCheck(sHosts)
            If dy_cCheck.ServiceInstalled(sServiceName) Then Return dy_cCheck.GetServiceState(sServiceName).ToString
            Return "not installed"
        Catch ex As Exception
            Return "no connection"
        End Try
    End Function

    ''' <summary>
    ''' In VB an empty String equals Nothing, so the default "" lets the shell open DocumentFile
    ''' with its associated program. Otherwise ProgramFile gets the path as one quoted argument. Any
    ''' exception is logged and gives False.
    ''' </summary>
    Friend Function OpenDocument(ByVal DocumentFile As String, Optional ByVal ProgramFile As String = "") As Boolean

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
            sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
            sErrorDescription.Append(excError.ToString).AppendLine()
            clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
180:        OpenDocument = False

        End Try

    End Function

    ''' <summary>
    ''' Busy-waits on the clock without sleeping, for PMillseconds milliseconds.
    ''' </summary>
    Public Sub Wait(ByVal PMillseconds As Integer)
        Dim dloopEndinMillseconds As Date = Now.AddMilliseconds(PMillseconds)
        While Now <= dloopEndinMillseconds
        End While
    End Sub

End Module
