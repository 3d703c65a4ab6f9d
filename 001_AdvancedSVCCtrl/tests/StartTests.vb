Imports System.Runtime.ExceptionServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Xunit

' The window tests share one Windows Forms thread model and the program's globals.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    ''' <summary>
    ''' A fresh, empty stand-in SCM for this test.
    ''' </summary>
    Friend Shared Sub UseNewScm()
        Environment.SetEnvironmentVariable("SCM_STUB_DIR", IO.Path.Combine(IO.Path.GetTempPath(), "scm-" & Guid.NewGuid.ToString("N")))
    End Sub

    ''' <summary>
    ''' A service name no earlier run has used, so that no saved account of it exists.
    ''' </summary>
    Friend Shared Function NewServiceName() As String
        Return "Svc" & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Runs the stand-in sc with sArgs and returns what it printed.
    ''' </summary>
    Friend Shared Function Sc(ByVal sArgs As String) As String
        Dim dy_psi As New ProcessStartInfo("sc", sArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using dy_pProcess As Process = Process.Start(dy_psi)
            Dim dy_sOutput As String = dy_pProcess.StandardOutput.ReadToEnd()
            dy_pProcess.WaitForExit()
            Return dy_sOutput
        End Using
    End Function

    ''' <summary>
    ''' The state sc reports for sName ("RUNNING", "STOPPED", "PAUSED"), or "" when it is not installed.
    ''' </summary>
    Friend Shared Function ScState(ByVal sName As String) As String
        Return Regex.Match(Sc("query """ & sName & """"), "STATE\s*:\s*\d+\s+(\w+)").Groups(1).Value
    End Function

    ''' <summary>
    ''' Runs the built program under mono with sArgs (split as a shell splits them) and waits for its
    ''' end; returns the folder its event log went to.
    ''' </summary>
    Friend Shared Function RunExe(ByVal sArgs As String) As String
        Dim dy_sEventLog As String = IO.Path.Combine(IO.Path.GetTempPath(), "eventlog-" & Guid.NewGuid.ToString("N"))
        Dim dy_psi As New ProcessStartInfo("mono", """" & GetType(frm_main).Assembly.Location & """ " & sArgs) With {.UseShellExecute = False}
        dy_psi.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & dy_sEventLog
        Using dy_pProcess As Process = Process.Start(dy_psi)
            If Not dy_pProcess.WaitForExit(60000) Then
                dy_pProcess.Kill()
                Throw New TimeoutException("Still running after 60 s: " & sArgs)
            End If
        End Using
        Return dy_sEventLog
    End Function

    ''' <summary>
    ''' Runs mod_main.main in this process with sArgs as its command line, from the values a new
    ''' start has (the program's globals outlive a run here).
    ''' </summary>
    Friend Shared Sub RunMain(ParamArray sArgs() As String)
        For Each dy_fField As Reflection.FieldInfo In GetType(mod_globalvariable).GetFields()
            If dy_fField.Name.StartsWith("gl_sCommand") Then dy_fField.SetValue(Nothing, "")
            If dy_fField.Name.StartsWith("gl_bCommand") Then dy_fField.SetValue(Nothing, False)
        Next
        gl_sServiceName = "AdvancedSmartMoveSVC"
        mod_main.gl_sCommandLine = {"AdvancedSVCCtrl.exe"}.Concat(sArgs).ToArray()
        mod_main.main()
    End Sub

    ''' <summary>
    ''' Runs main with sArgs; once its window is open, hands it to aTest on the window's thread and
    ''' closes it, unless aTest did. A failure inside aTest is thrown again after main has ended.
    ''' </summary>
    Friend Shared Sub WithWindow(ByVal aTest As Action(Of frm_main), ParamArray sArgs() As String)
        Dim dy_exFailure As Exception = Nothing
        Dim dy_tmCheck As New Timer With {.Interval = 300}
        AddHandler dy_tmCheck.Tick,
            Sub()
                Dim dy_frm As frm_main = Application.OpenForms.OfType(Of frm_main)().FirstOrDefault()
                If dy_frm Is Nothing Then Return
                dy_tmCheck.Stop()
                Try
                    aTest(dy_frm)
                Catch ex As Exception
                    dy_exFailure = ex
                End Try
                If dy_frm.Visible Then dy_frm.Close()
            End Sub
        dy_tmCheck.Start()
        RunMain(sArgs)
        dy_tmCheck.Dispose()
        If dy_exFailure IsNot Nothing Then ExceptionDispatchInfo.Capture(dy_exFailure).Throw()
    End Sub

    ''' <summary>
    ''' Once a dialog (a form other than frm_main, a message box too) opens, hands it to aAnswer.
    ''' </summary>
    Friend Shared Sub AnswerDialog(ByVal aAnswer As Action(Of Form))
        Dim dy_tmCheck As New Timer With {.Interval = 200}
        AddHandler dy_tmCheck.Tick,
            Sub()
                Dim dy_frm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not TypeOf f Is frm_main)
                If dy_frm Is Nothing Then Return
                dy_tmCheck.Dispose()
                aAnswer(dy_frm)
            End Sub
        dy_tmCheck.Start()
    End Sub

    ''' <summary>
    ''' Clicks the button labelled sText on a dialog.
    ''' </summary>
    Friend Shared Sub ClickButton(ByVal frm As Form, ByVal sText As String)
        frm.Controls.OfType(Of Button)().First(Function(b) b.Text = sText).PerformClick()
    End Sub

    ''' <summary>
    ''' Lets the window's thread handle its events (timers too) for iMilliseconds.
    ''' </summary>
    Friend Shared Sub Pump(ByVal iMilliseconds As Integer)
        Dim dy_dEnd As Date = Now.AddMilliseconds(iMilliseconds)
        Do While Now < dy_dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Load: a bare start shows the default service with its saved account, a start with /USERNAME
    ''' the command's account; as administrator (root) the control buttons are enabled.
    ''' </summary>
    <Fact>
    Public Sub StartOpensTheWindowWithServiceAccountAndRights()
        UseNewScm()
        Dim dy_sUser As String = NewServiceName()
        RunMain("/SERVICENAME:AdvancedSmartMoveSVC", "/INSTALL", "/USERNAME:" & dy_sUser, "/PASSWORT:pw")
        Sc("start AdvancedSmartMoveSVC")
        Dim dy_sSeen As String = ""
        WithWindow(Sub(dy_frm)
                       Dim dy_dEnd As Date = Now.AddSeconds(5)
                       Do While dy_frm.lbl_StatusService.Text <> "Running" AndAlso Now < dy_dEnd
                           Pump(100)
                       Loop
                       dy_sSeen = String.Join("|", dy_frm.tslbl_Service.Text, dy_frm.lbl_servicenameset.Text, dy_frm.lbl_thisPC.Text,
                                              dy_frm.tslbl_Version.Text, dy_frm.lbl_StatusService.Text, dy_frm.lbl_serviceusernameset.Text,
                                              dy_frm.cmd_installservice.Enabled, dy_frm.cmd_svcstart.Enabled, dy_frm.cmd_svcstop.Enabled,
                                              dy_frm.cmd_svcpause.Enabled, dy_frm.cmd_svccont.Enabled)
                   End Sub)
        Assert.Equal(String.Join("|", "AdvancedSmartMoveSVC", "AdvancedSmartMoveSVC", Environment.MachineName,
                                 New cls_ThisApp().ExeVersion, "Running", dy_sUser, True, True, True, True, True), dy_sSeen)

        WithWindow(Sub(dy_frm) dy_sSeen = dy_frm.lbl_serviceusernameset.Text, "/SERVICENAME:AdvancedSmartMoveSVC", "/USERNAME:.\other")
        Assert.Equal(".\other", dy_sSeen)
    End Sub

End Class
