''' <summary>
''' Entry point that first loads stored settings and then applies the command line, so that command
''' values win. When the arguments parse and name a service, it picks the target PC, sets the log
''' application name by substring (a later match overrides an earlier one), and runs one action:
''' install, uninstall, stop, start or restart. Install stops and removes any existing service,
''' reuses the stored password when the user matches and "****" was given, then installs and saves
''' the credentials. Stop, start and restart require gl_bAdmin. The optional folder-creation
''' switches run afterwards, and the main form opens only when no action ran.
''' </summary>
Module mod_main
    ''' <summary>
    ''' The command line that main reads, item 0 being the program; a test hands in its own.
    ''' </summary>
    Friend gl_sCommandLine As String() = Environment.GetCommandLineArgs()

    ''' <summary>
    ''' Startup Main Sub of Programm
    ''' </summary>
    <STAThread()> Public Sub main()
10:     Dim dy_sFlowMessage As New System.Text.StringBuilder
        ' Starts True. Every action branch and both folder switches set it False, including stop,
        ' start and restart refused for lack of admin rights. The dialog therefore opens only for
        ' an unparsed command line, a missing service name, a service name with no action flag, or
        ' no switches at all.
        Dim dy_bStart As Boolean
        ' Defaults to the local PC and is replaced by the remote PC when one is given. It is
        ' passed both to ClsServiceCheck and to fkt_RestartService, so every action targets the
        ' same machine.
        Dim dy_sPCName As String
        ' One instance serves the whole run. Before install or uninstall, StopService is called
        ' repeatedly until it returns True, with no count or time limit, so the program stays in
        ' that loop for as long as the service cannot be stopped.
        Dim dy_cCheck As ClsServiceCheck
        ' A second instance for the same PC, used only to uninstall an existing service during
        ' reinstall before dy_cCheck installs it again.
        Dim dy_Systeminstall As ClsServiceCheck

20:     dy_sFlowMessage.Append("mod_main.main").AppendLine()

30:     Try
40:
50:         fkt_MainRead()  'First read the Commandline and after the Database.
            ' To avoid that the Database value overwrite the Commands!

60:         dy_bStart = True
70:         If ProcessCommandArgs(gl_sCommandLine) Then
80:             If gl_sCommandServiceName.Length > 0 Then
90:                 gl_sServiceName = gl_sCommandServiceName
100:                dy_sFlowMessage.Append("Servicename: " & gl_sServiceName).AppendLine()

                    'Default Themaserver
110:                dy_sPCName = gl_sLocalPCName

                    'If possible we use the remote PC (not near the client).
120:                If gl_sCommandRemotePC.Length > 0 Then
                        ' Only a non-empty remote name replaces the local PC, so an empty remote
                        ' argument keeps the local machine.
                        dy_sPCName = gl_sCommandRemotePC
                    End If

130:                If InStr(gl_sCommandServiceName, "Report") Then clsLog.ApplicationName = "AdvancedReportV2"
140:                If InStr(gl_sCommandServiceName, "SQL") Then clsLog.ApplicationName = "AdvancedSQLV2"
150:                If InStr(gl_sCommandServiceName, "User") Then clsLog.ApplicationName = "AdvancedUsrSVC"

160:                gl_bDebug = gl_bCommandDebug

170:
180:                dy_cCheck = New ClsServiceCheck(dy_sPCName)

190:                If gl_bCommandInstall Then
                        'STOP
200:                    Do While dy_cCheck.StopService(gl_sServiceName) = False
210:
                        Loop

220:                    If dy_cCheck.ServiceInstalled(gl_sServiceName) = True Then
230:                        'clear if reinstall -> Then we Update the Service without constant change the Service
240:                        dy_Systeminstall = New ClsServiceCheck(dy_sPCName)
250:                        dy_Systeminstall.UninstallService(gl_sServiceName)
260:
                        End If

270:                    fkt_ServiceUserRead(gl_sUsername, gl_sPassword)  'Read Database
280:                    If (gl_sCommandUsername.Length > 0) And (gl_sUsername.Trim = gl_sCommandUsername.Trim) Then
290:                        If gl_sCommandPasswort.Contains("****") Then
                                'Write Password 
300:                            gl_sCommandPasswort = gl_sPassword
310:
                            End If
320:
                        End If


330:                    dy_cCheck.InstallService(gl_sServiceName, gl_sServiceName, gl_sCommandPathExeName, gl_sCommandUsername, gl_sCommandPasswort)
340:                    fkt_ServiceUserSave(gl_sCommandUsername, gl_sCommandPasswort)
350:                    dy_bStart = False
360:
                    ElseIf gl_bCommandUnInstall Then
                        'STOP
370:                    Do While dy_cCheck.StopService(gl_sServiceName) = False
380:
                        Loop

390:                    If dy_cCheck.ServiceInstalled(gl_sServiceName) = True Then
400:                        dy_cCheck.UninstallService(gl_sServiceName)
410:
                        End If

420:                    dy_bStart = False
430:
                    ElseIf gl_bCommandSTOP Then
                        'STOP
440:                    If gl_bAdmin Then
450:                        dy_cCheck.StopService(gl_sServiceName)
460:
                        Else
470:                        dy_sFlowMessage.Append("STOP no possible! The user have no administative right!!").AppendLine()
480:                        clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
490:
                        End If
500:                    dy_bStart = False
510:
                    ElseIf gl_bCommandSTARTSVC Then
520:                    If gl_bAdmin Then
                            'START
530:                        dy_cCheck.StartService(gl_sServiceName)
540:
                        Else
550:                        dy_sFlowMessage.Append("START no possible! The user have no administative right!!").AppendLine()
560:                        clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
570:
                        End If
580:                    dy_bStart = False
590:
                    ElseIf gl_bCommandRestart Then
600:                    If gl_bAdmin Then
                            'Restart
610:                        fkt_RestartService(dy_sPCName)
620:
                        Else
630:                        dy_sFlowMessage.Append("Restart no possible! The user have no administative right!!").AppendLine()
640:                        clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
650:
                        End If
660:                    dy_bStart = False
670:
                    Else
680:
                    End If
690:
                Else    'If gl_sCommandServiceName.Length > 0 Then
700:                MsgBox("No Service Name as Command.")
710:
                End If
720:
            End If

730:        If gl_bCommandCreateSystemDesktop = True Then
740:            Dim dy_WindowsPath As String = clsFU.GetSpecialFolder(Environment.SpecialFolder.Windows)
750:            Dim dy_sDesktop32bit As String = dy_WindowsPath & "\System32\config\systemprofile\Desktop"
760:            Dim dy_sDesktop64bit As String = dy_WindowsPath & "\SysWOW64\config\systemprofile\Desktop"
770:            Dim dy_sDesktopPath As String = dy_WindowsPath & "\SysWOW64\config\systemprofile\Desktop"

780:            If clsOS.Is64BitOS Then
790:                dy_sDesktopPath = dy_sDesktop64bit
800:
                Else
810:                dy_sDesktopPath = dy_sDesktop32bit
820:
                End If

830:            If clsFU.FolderExists(dy_sDesktopPath) = False Then
840:                If clsFU.CreatePath(dy_sDesktopPath) = False Then
850:
                    End If
860:
                End If
870:            dy_bStart = False
880:
            End If

890:        If gl_sCommandCreatePath.Length > 0 Then
900:            Dim dy_sPath As String = gl_sCommandCreatePath
910:            If clsFU.FolderExists(dy_sPath) = False Then
920:                If clsFU.CreatePath(dy_sPath) = False Then
930:
                    End If
940:
                End If
950:            dy_bStart = False
960:
            End If

970:        If dy_bStart Then
                'FirstStart
980:            frm_main.ShowDialog()
990:
            End If

1000:

        Catch ex As System.Exception
1010:       dy_sFlowMessage.Append("Error line: " & Err.Erl()).AppendLine()
1020:       dy_sFlowMessage.Append(ex.ToString).AppendLine()
1030:       clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1040:
        End Try
    End Sub
End Module
