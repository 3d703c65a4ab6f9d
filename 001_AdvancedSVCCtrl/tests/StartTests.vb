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

    <Fact>
    Public Sub BareStartOpensTheWindowWithLiveStatus()
        UseNewScm()
        Sc("create AdvancedSmartMoveSVC binPath= /opt/AdvancedSmartMoveSVC.exe")
        Sc("start AdvancedSmartMoveSVC")
        Dim dy_sSeen As String = ""
        Dim dy_tmCheck As New Timer With {.Interval = 1500}
        AddHandler dy_tmCheck.Tick,
            Sub()
                dy_tmCheck.Stop()
                Dim dy_frm As frm_main = Application.OpenForms.OfType(Of frm_main)().Single()
                dy_sSeen = String.Join("|", dy_frm.tslbl_Service.Text, dy_frm.lbl_servicenameset.Text, dy_frm.lbl_thisPC.Text,
                                       dy_frm.tslbl_Version.Text, dy_frm.lbl_StatusService.Text, dy_frm.cmd_svcstart.Enabled, dy_frm.cmd_installservice.Enabled)
                dy_frm.cmd_exit.PerformClick()
            End Sub
        dy_tmCheck.Start()

        mod_main.main()

        Assert.Equal(String.Join("|", "AdvancedSmartMoveSVC", "AdvancedSmartMoveSVC", Environment.MachineName,
                                 New cls_ThisApp().ExeVersion, "Running", True, True), dy_sSeen)
    End Sub

End Class
