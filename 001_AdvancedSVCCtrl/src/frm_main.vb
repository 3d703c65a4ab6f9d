''' <summary>
''' Manages a single Windows service, named in gl_sServiceName, on the local machine through
''' ClsServiceCheck. A timer polls and shows the service's status. Buttons start, stop, pause or
''' continue it through fkt_SetServiceStatus, install it with credentials confirmed in a dialog, or
''' uninstall it after a Yes/No prompt. Load fills the labels, reads the stored service user, and
''' enables the install and control buttons only for administrators. Load and the install handler
''' share the global username and password fields, so a "****" placeholder from the command line is
''' resolved to the stored password in both places.
''' </summary>
Public Class frm_main

    Private gl_bCbx_prglockChanged As Boolean = True

    Private gl_bFormInit As Boolean = True

#Region "Form Kopf"

    ''' <summary>
    ''' Sends one state change to the named service and returns True only if the connection
    ''' succeeded and the matching ClsServiceCheck call reported success. Any exception is logged
    ''' and yields False, so callers only need the Boolean. sHosts is used only in the error text;
    ''' the connection always goes to gl_sLocalPCName.
    ''' </summary>
    Public Function fkt_SetServiceStatus(sServiceName As String, sHosts As String, sStatus As ClsServiceCheck.EServiceStatus) As Boolean
        Dim i_Err As Integer = 30
        Dim bResult As Boolean
        ' Starts as the local PC name, so the service object below targets this machine.
        Dim sIP As String = gl_sLocalPCName
        i_Err = 10
        Try
            i_Err = 20
            'Start Service Control

            i_Err = 65
            i_Err = 70
            ' Call local client service object, giving it the IP address of the remote machine.
            i_Err = 160
            Dim s As New ClsServiceCheck(sIP)

            i_Err = 170
            ' A failed connection skips every service call and returns False without raising an
            ' error.
            If Not s.ConnError Then
                i_Err = 180
                Select Case sStatus
                    Case ClsServiceCheck.EServiceStatus.SStart
                        bResult = s.StartService(sServiceName)
                    Case ClsServiceCheck.EServiceStatus.SStop
                        bResult = s.StopService(sServiceName)
                    Case ClsServiceCheck.EServiceStatus.SPause
                        bResult = s.PauseService(sServiceName)
                    Case ClsServiceCheck.EServiceStatus.SContinuose
                        bResult = s.ContinueService(sServiceName)
                End Select
                i_Err = 250
                ' Dispose of object.  Don't forget to do this!!!
                s = Nothing
                i_Err = 260
            Else
                i_Err = 270
                bResult = False
                i_Err = 280
            End If

            i_Err = 290
            Return bResult
        Catch ex As Exception
            i_Err = 310
            ' Builds the diagnostic text from the host arguments, the requested status and the VB
            ' Err/Erl details before the exception is logged.
            dy_sErrorMessage = vbCrLf & " - sHosts: " + sHosts & " - sIP: " & sIP & " - sStatus: " & sStatus.ToString() & vbCrLf & " - Line: " & Erl() & vbCrLf & " - Number:" & Err.Number & vbCrLf & " - Source:" & Err.Source & vbCrLf & " - Description:" & Err.Description
            i_Err = 320
            clsLog.Eventlog("modMain.fkt_SetServiceStatus", dy_sErrorMessage & vbCrLf & ex.ToString(), cls_LogEvents.EventPriority.Events0Main, System.Diagnostics.EventLogEntryType.Error, True)

            i_Err = 325
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Installs the service under an account that the user confirms in frm_username, then saves
    ''' that account so the next Load can read it back.
    ''' </summary>
    Private Sub cmd_installservice_Click(sender As Object, e As EventArgs) Handles cmd_installservice.Click
        Dim i_Err As Integer = 10
        Dim me_sb As New Text.StringBuilder

        i_Err = 20
        me_sb.Append("frm_main.cmd_installservice_Click").AppendLine()
        i_Err = 30
        Try
            i_Err = 40
            i_Err = 50
            'Open manage service object.  Passing an empty host will open it for the local machine.
            Dim s As New ClsServiceCheck("")
            i_Err = 60
            Dim frm_dlguser As New frm_username
            i_Err = 70
            ' A username given on the command line takes precedence over the stored one. A
            ' password containing "****" is treated as a placeholder and is replaced by the stored
            ' password.
            If gl_sCommandUsername.Length > 0 Then
                i_Err = 80
                frm_dlguser.txt_Username.Text = gl_sCommandUsername
                i_Err = 90
                If gl_sCommandPasswort.Contains("****") Then
                    i_Err = 100
                    gl_sCommandPasswort = gl_sPassword
                    i_Err = 110
                End If
                i_Err = 120
                frm_dlguser.txt_Password.Text = gl_sCommandPasswort
                i_Err = 130
            Else
                i_Err = 140
                frm_dlguser.txt_Username.Text = gl_sUsername
                i_Err = 150
                frm_dlguser.txt_Password.Text = gl_sPassword
                i_Err = 160
            End If
            i_Err = 170
            Dim iResult As Integer = frm_dlguser.ShowDialog()

            i_Err = 180
            ' ShowDialog returns a DialogResult, and comparing it with MsgBoxResult.Ok works
            ' because both OK values are 1. Cancelling leaves the stored credentials and the
            ' installation unchanged.
            If iResult = MsgBoxResult.Ok Then
                i_Err = 190
                ' The values confirmed in the dialog overwrite the globals first, so the install,
                ' the label and the save all use the same account.
                gl_sUsername = gl_sFormUsername
                i_Err = 200
                gl_sPassword = gl_sFormPasswort
                i_Err = 210
                s.InstallService(gl_sServiceName, gl_sServiceName, "", gl_sUsername, gl_sPassword)
                i_Err = 220
                lbl_serviceusernameset.Text = gl_sUsername

                i_Err = 230
                fkt_ServiceUserSave(gl_sUsername, gl_sPassword)
                i_Err = 240
            End If
            i_Err = 250
            s = Nothing
            i_Err = 260
        Catch ex As Exception
            i_Err = 270
            me_sb.Append("Error line: " + Erl().ToString()).AppendLine()
            i_Err = 280
            me_sb.Append(ex.ToString()).AppendLine()
            i_Err = 290
            clsLog.Eventlog(me_sb, cls_LogEvents.EventPriority.Events0Main, System.Diagnostics.EventLogEntryType.Error, True)
            i_Err = 300
        End Try
    End Sub

    Private Sub tm_service_Tick(sender As Object, e As EventArgs) Handles tm_service.Tick
        ' Refreshes the status label on every timer tick. The tick is enabled in Load.
        lbl_StatusService.Text = fkt_getServiceStatus(gl_sServiceName, gl_sLocalPCName, "")
    End Sub

    Private Sub cmd_svcstart_Click(sender As Object, e As EventArgs) Handles cmd_svcstart.Click
        ' The error label is shown whenever the request returns False, whether the connection
        ' failed, the call failed or an exception was caught. The three handlers below follow the
        ' same pattern.
        lbl_serviceerror.Visible = Not (fkt_SetServiceStatus(gl_sServiceName, gl_sLocalPCName, ClsServiceCheck.EServiceStatus.SStart))
    End Sub

    Private Sub cmd_svcstop_Click(sender As Object, e As EventArgs) Handles cmd_svcstop.Click
        lbl_serviceerror.Visible = Not (fkt_SetServiceStatus(gl_sServiceName, gl_sLocalPCName, ClsServiceCheck.EServiceStatus.SStop))
    End Sub

    Private Sub cmd_svcpause_Click(sender As Object, e As EventArgs) Handles cmd_svcpause.Click
        lbl_serviceerror.Visible = Not (fkt_SetServiceStatus(gl_sServiceName, gl_sLocalPCName, ClsServiceCheck.EServiceStatus.SPause))
    End Sub

    Private Sub cmd_svccont_Click(sender As Object, e As EventArgs) Handles cmd_svccont.Click
        lbl_serviceerror.Visible = Not (fkt_SetServiceStatus(gl_sServiceName, gl_sLocalPCName, ClsServiceCheck.EServiceStatus.SContinuose))
    End Sub

    Private Sub cmd_showservices_Click(sender As Object, e As EventArgs) Handles cmd_showservices.Click
        ' Opens the Windows Services console through the shared OpenDocument helper.
        Call OpenDocument("services.msc", "")
    End Sub

#End Region

    Private Sub frm_main_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
    End Sub

    Private Sub frm_main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tslbl_Service.Text = gl_sServiceName
        lbl_thisPC.Text = gl_sLocalPCName
        tm_service.Enabled = True

        tslbl_Version.Text = gl_sExeVersion
        lbl_servicenameset.Text = gl_sServiceName
        ' Loads the saved service account into gl_sUsername and gl_sPassword before the "****"
        ' placeholder check, so the substitution has a stored password to use.
        fkt_ServiceUserRead(gl_sUsername, gl_sPassword)
        If gl_sCommandUsername.Length > 0 Then
            lbl_serviceusernameset.Text = gl_sCommandUsername
            If gl_sCommandPasswort.Contains("****") Then
                gl_sCommandPasswort = gl_sPassword
            End If
        Else
            lbl_serviceusernameset.Text = gl_sUsername
        End If


        ' Checks whether the current Windows user is in the built-in Administrators role. The
        ' install and start/stop/pause/continue buttons are enabled only in that case.
        ' cmd_uninstallservice is not changed here, and lbl_Admin is cleared only for
        ' administrators.
        Dim identity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim principal As New System.Security.Principal.WindowsPrincipal(identity)

        If principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
            lbl_Admin.Text = ""
            gl_bAdmin = True
            cmd_installservice.Enabled = True
            cmd_svcstart.Enabled = True
            cmd_svcstop.Enabled = True
            cmd_svcpause.Enabled = True
            cmd_svccont.Enabled = True
        Else
            gl_bAdmin = False
            cmd_installservice.Enabled = False
            cmd_svcstart.Enabled = False
            cmd_svcstop.Enabled = False
            cmd_svcpause.Enabled = False
            cmd_svccont.Enabled = False
        End If

    End Sub

    Private Sub cmd_uninstallservice_Click(sender As Object, e As EventArgs) Handles cmd_uninstallservice.Click
        Dim s As New ClsServiceCheck("")

        If MsgBox("Do you realy want to uninstall the service?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' Repeats StopService until it reports success, so uninstalling starts only after the
            ' stop is acknowledged.
            Do Until s.StopService(gl_sServiceName)
            Loop
            ' Uninstalls only if the service is still registered.
            If s.ServiceInstalled(gl_sServiceName) Then s.UninstallService(gl_sServiceName)
            s = Nothing
        End If

    End Sub

    Private Sub cmd_exit_Click(sender As Object, e As EventArgs) Handles cmd_exit.Click
        Me.Close()
    End Sub

End Class
