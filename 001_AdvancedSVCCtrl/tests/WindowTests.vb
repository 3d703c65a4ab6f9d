Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Xunit
Imports AdvancedSVCCtrl.Tests.StartTests

''' <summary>
''' The jobs of frm_main and frm_username, through their own buttons, against the stand-in SCM.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' Drives the main window and the account dialog of the control program through their buttons,
    ''' and checks the service registrations and saved account that result. Each test calls
    ''' UseNewScm and then opens the window with WithWindow and the given command-line switches. Any
    ''' dialog answer is queued with AnswerDialog before the click that opens the dialog. The libc
    ''' imports dup and dup2 let one test point the process's standard output (descriptor 1) at a
    ''' file while a button runs, and then restore it.
    ''' </summary>
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer

    ''' <summary>
    ''' The label is read after a one-second pump, the service is then stopped from outside the
    ''' window with sc, and one more second must be enough for the label to follow, giving
    ''' Running|Stopped.
    ''' </summary>
    <Fact>
    Public Sub StatusFollowsAChangeMadeElsewhereWithinASecond()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Sc("start Svc")
        Dim dy_sSeen As String = ""
        WithWindow(Sub(dy_frm)
                       Pump(1000)
                       dy_sSeen = dy_frm.lbl_StatusService.Text
                       Sc("stop Svc")
                       Pump(1000)
                       dy_sSeen &= "|" & dy_frm.lbl_StatusService.Text
                   End Sub, "/SERVICENAME:Svc")
        Assert.Equal("Running|Stopped", dy_sSeen)
    End Sub

    ''' <summary>
    ''' Install opens the dialog filled with the command's user and, for "****", the saved password.
    ''' OK puts the dialog's account on the registration, keeping its path, shows and saves it;
    ''' Cancel changes nothing.
    ''' </summary>
    <Fact>
    Public Sub InstallTakesTheDialogsAccountOnOkOnly()
        UseNewScm()
        Dim dy_sName As String = NewServiceName()
        ' Registers the service from the command line first, with a user and a password, so the
        ' later /PASSWORT:**** switch has a saved password to fill into the dialog.
        RunMain("/SERVICENAME:" & dy_sName, "/INSTALL", "/PATHEXENAME:/opt/Svc.exe", "/USERNAME:.\bob", "/PASSWORT:pw1")
        Dim dy_sPrefilled As String = ""
        Dim dy_sLabel As String = ""
        WithWindow(Sub(dy_frm)
                       AnswerDialog(Sub(dy_frmDialog)
                                        Dim dy_dlg As frm_username = CType(dy_frmDialog, frm_username)
                                        ' Captured before editing, so the assertion sees what the
                                        ' dialog was opened with: the /USERNAME value and the
                                        ' password saved by the earlier install.
                                        dy_sPrefilled = dy_dlg.txt_Username.Text & "|" & dy_dlg.txt_Password.Text
                                        dy_dlg.txt_Username.Text = ".\eve"
                                        dy_dlg.txt_Password.Text = "pw2"
                                        ClickButton(dy_dlg, "OK")
                                    End Sub)
                       dy_frm.cmd_installservice.PerformClick()
                       dy_sLabel = dy_frm.lbl_serviceusernameset.Text
                   End Sub, "/SERVICENAME:" & dy_sName, "/USERNAME:.\bob", "/PASSWORT:****")
        ' Runs of whitespace collapse to single spaces, so the multi-line qc output can be matched
        ' as one string whatever the column padding.
        Dim dy_sConfig As String = Regex.Replace(Sc("qc " & dy_sName), "\s+", " ")
        Dim dy_sUser As String = "", dy_sPassword As String = ""
        fkt_ServiceUserRead(dy_sUser, dy_sPassword)
        Assert.Equal(".\bob|pw1", dy_sPrefilled)
        ' The binary path from the command-line install must survive, and only the start name
        ' changes to the account typed in the dialog.
        Assert.Contains("BINARY_PATH_NAME : /opt/Svc.exe DISPLAY_NAME : " & dy_sName & " SERVICE_START_NAME : .\eve", dy_sConfig)
        Assert.Equal(".\eve|.\eve|pw2", dy_sLabel & "|" & dy_sUser & "|" & dy_sPassword)

        ' A second window without user switches, in which the dialog is edited and then cancelled.
        ' Nothing set by the OK run may change.
        WithWindow(Sub(dy_frm)
                       AnswerDialog(Sub(dy_frmDialog)
                                        CType(dy_frmDialog, frm_username).txt_Username.Text = ".\mallory"
                                        ClickButton(dy_frmDialog, "Cancel")
                                    End Sub)
                       dy_frm.cmd_installservice.PerformClick()
                       dy_sLabel = dy_frm.lbl_serviceusernameset.Text
                   End Sub, "/SERVICENAME:" & dy_sName)
        fkt_ServiceUserRead(dy_sUser, dy_sPassword)
        ' Compared with the configuration captured after OK, so any change made by Cancel fails
        ' here.
        Assert.Equal(dy_sConfig, Regex.Replace(Sc("qc " & dy_sName), "\s+", " "))
        Assert.Equal(".\eve|.\eve|pw2", dy_sLabel & "|" & dy_sUser & "|" & dy_sPassword)
    End Sub

    ''' <summary>
    ''' No must leave the running service in place, which is read through ScState between the
    ''' clicks. Yes then removes the registration, so querying it fails with 1060.
    ''' </summary>
    <Fact>
    Public Sub UninstallDeletesTheRegistrationOnYesOnly()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Sc("start Svc")
        Dim dy_sSeen As String = ""
        WithWindow(Sub(dy_frm)
                       AnswerDialog(Sub(dy_frmBox) ClickButton(dy_frmBox, "No"))
                       dy_frm.cmd_uninstallservice.PerformClick()
                       dy_sSeen = ScState("Svc")
                       AnswerDialog(Sub(dy_frmBox) ClickButton(dy_frmBox, "Yes"))
                       dy_frm.cmd_uninstallservice.PerformClick()
                   End Sub, "/SERVICENAME:Svc")
        Assert.Equal("RUNNING", dy_sSeen)
        Assert.Contains("FAILED 1060", Sc("query Svc"))
    End Sub

    ''' <summary>
    ''' Each control button changes the state; a failed one (pause of a stopped service) shows the
    ''' error hint until the next success.
    ''' </summary>
    <Fact>
    Public Sub ControlButtonsChangeTheStateAndShowFailures()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Dim dy_sSeen As New List(Of String)
        WithWindow(Sub(dy_frm)
                       ' In this order the first pause meets a stopped service and fails, so the
                       ' error hint shows. The start that follows must hide it again, and pause,
                       ' continue and stop then act on a live service.
                       For Each dy_cmd As Button In {dy_frm.cmd_svcpause, dy_frm.cmd_svcstart, dy_frm.cmd_svcpause, dy_frm.cmd_svccont, dy_frm.cmd_svcstop}
                           dy_cmd.PerformClick()
                           dy_sSeen.Add(ScState("Svc") & "/" & dy_frm.lbl_serviceerror.Visible)
                       Next
                   End Sub, "/SERVICENAME:Svc")
        Assert.Equal({"STOPPED/True", "RUNNING/False", "PAUSED/False", "RUNNING/False", "STOPPED/False"}, dy_sSeen)
    End Sub

    ''' <summary>
    ''' "Windows Service" opens the Services console; the stand-in lists on the terminal, caught here.
    ''' </summary>
    <Fact>
    Public Sub WindowsServiceButtonOpensTheServicesConsole()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Sc("start Svc")
        Dim dy_sListing As String = IO.Path.GetTempFileName()
        WithWindow(Sub(dy_frm)
                       Using dy_fsListing As New IO.FileStream(dy_sListing, IO.FileMode.Create)
                           ' Keeps a copy of descriptor 1 so that standard output can be put back
                           ' after the click.
                           Dim dy_iStdout As Integer = dup(1)
                           ' Points descriptor 1 at the listing file, so whatever the button's
                           ' command writes to stdout during the click lands there.
                           dup2(dy_fsListing.SafeFileHandle.DangerousGetHandle().ToInt32(), 1)
                           dy_frm.cmd_showservices.PerformClick()
                           ' Restores the original standard output while the file stream is still
                           ' open.
                           dup2(dy_iStdout, 1)
                       End Using
                   End Sub, "/SERVICENAME:Svc")
        ' The listing may arrive after the click returns, so the file is polled every 100 ms for
        ' up to ten seconds before asserting.
        Dim dy_dEnd As Date = Now.AddSeconds(10)
        Do Until Regex.IsMatch(IO.File.ReadAllText(dy_sListing), "Svc\s+Svc\s+Running") OrElse Now > dy_dEnd
            Threading.Thread.Sleep(100)
        Loop
        ' Expects the row for Svc with display name Svc, state Running and account LocalSystem,
        ' none of which was set by the test.
        Assert.Matches("Svc\s+Svc\s+Running\s+LocalSystem", IO.File.ReadAllText(dy_sListing))
    End Sub

    ''' <summary>
    ''' Exit, and Esc through the key handling of the window, close it and let the program end.
    ''' </summary>
    <Fact>
    Public Sub ExitAndEscCloseTheWindow()
        UseNewScm()
        Dim dy_sSeen As String = ""
        WithWindow(Sub(dy_frm)
                       dy_frm.cmd_exit.PerformClick()
                       dy_sSeen = dy_frm.Visible.ToString
                   End Sub)
        WithWindow(Sub(dy_frm)
                       ' &H100 is WM_KEYDOWN, with Escape as the key. Passing it through
                       ' PreProcessMessage exercises the form's own key handling rather than a
                       ' button.
                       Dim dy_msgEsc As Message = Message.Create(dy_frm.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero)
                       dy_frm.PreProcessMessage(dy_msgEsc)
                       dy_sSeen &= "|" & dy_frm.Visible.ToString
                   End Sub)
        ' Both ways of closing must leave the window hidden.
        Assert.Equal("False|False", dy_sSeen)
    End Sub

End Class
