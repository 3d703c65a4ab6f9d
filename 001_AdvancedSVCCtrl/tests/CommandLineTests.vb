Imports System.Text.RegularExpressions
Imports Xunit
Imports AdvancedSVCCtrl.Tests.StartTests

''' <summary>
''' The command-line jobs, run as users and the service 002 run them: the built program under mono.
''' </summary>
Public Class CommandLineTests

    ''' <summary>
    ''' sc's configuration of sName on one line: path, display name and account.
    ''' </summary>
    Private Shared Function ScConfig(ByVal sName As String) As String
        Return Regex.Replace(Sc("qc " & sName), "\s+", " ")
    End Function

    ''' <summary>
    ''' The account the program saved for sService: "user|password".
    ''' </summary>
    Private Shared Function SavedAccount(ByVal sService As String) As String
        Dim dy_sFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "/AdvancedSVCCtrl/AdvancedSVCCtrl.crc"
        Return clsFU.INIRead(dy_sFile, sService, "user", "") & "|" & clsFU.INIRead(dy_sFile, sService, "password", "")
    End Function

    <Fact>
    Public Sub InstallRegistersPathAndAccountAndSavesTheAccount()
        UseNewScm()
        Dim dy_sName As String = NewServiceName()
        RunExe("/SERVICENAME:" & dy_sName & " /INSTALL /PATHEXENAME:/opt/" & dy_sName & ".exe '/USERNAME:.\bob' /PASSWORT:pw1")
        Assert.Contains("BINARY_PATH_NAME : /opt/" & dy_sName & ".exe DISPLAY_NAME : " & dy_sName & " SERVICE_START_NAME : .\bob", ScConfig(dy_sName))
        Assert.Equal(".\bob|pw1", SavedAccount(dy_sName))
    End Sub

    <Fact>
    Public Sub UninstallStopsAndDeletesTheRegistration()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Sc("start Svc")
        RunExe("/SERVICENAME:Svc /UNINSTALL")
        Assert.Contains("FAILED 1060", Sc("query Svc"))
    End Sub

    <Fact>
    Public Sub StartsvcAndStopChangeTheState()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        RunExe("/SERVICENAME:Svc /STARTSVC")
        Dim dy_sAfterStart As String = ScState("Svc")
        RunExe("/SERVICENAME:Svc /STOP")
        Assert.Equal("RUNNING|STOPPED", dy_sAfterStart & "|" & ScState("Svc"))
    End Sub

    ''' <summary>
    ''' The restart ends as soon as the service runs again: after the 5 s pause, well within the 30 s
    ''' it allows the start.
    ''' </summary>
    <Fact>
    Public Sub RestartRunsTheServiceAgainWithoutWaitingOut()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Sc("start Svc")
        Dim dy_swTime As Stopwatch = Stopwatch.StartNew()
        RunExe("/RESTART /SERVICENAME:""Svc""")
        Assert.Equal("RUNNING", ScState("Svc"))
        Assert.InRange(dy_swTime.Elapsed.TotalSeconds, 5, 20)
    End Sub

    ''' <summary>
    ''' /REMOTEPC with this machine's name acts there; an unreachable host is logged and the program ends.
    ''' </summary>
    <Fact>
    Public Sub RemotePcActsOnThatHostAndEndsWhenItIsUnreachable()
        UseNewScm()
        Sc("create Svc binPath= /opt/Svc.exe")
        Sc("start Svc")
        RunExe("/SERVICENAME:Svc /STOP /REMOTEPC:" & Environment.MachineName)
        Assert.Equal("STOPPED", ScState("Svc"))

        Dim dy_sEventLog As String = RunExe("/SERVICENAME:Svc /STARTSVC /REMOTEPC:unreachable.invalid")
        Assert.Equal("STOPPED", ScState("Svc"))
        Assert.Contains("FAILED 1722", String.Concat(IO.Directory.GetFiles(dy_sEventLog, "*.log", IO.SearchOption.AllDirectories).Select(AddressOf IO.File.ReadAllText)))
    End Sub

    ''' <summary>
    ''' Both folder options work without /SERVICENAME and without a message box (RunExe would time out
    ''' on one). Under Mono the Windows folder is "", so the system desktop lands under /SysWOW64.
    ''' </summary>
    <Fact>
    Public Sub FolderOptionsCreateTheFolders()
        Dim dy_sDesktop As String = "/SysWOW64/config/systemprofile/Desktop"
        If IO.Directory.Exists("/SysWOW64") Then IO.Directory.Delete("/SysWOW64", True)
        Dim dy_sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"), "a", "b")
        RunExe("/CREATESYSTEMDESKTOP /CREATEPATH:" & dy_sPath)
        Assert.True(IO.Directory.Exists(dy_sDesktop) And IO.Directory.Exists(dy_sPath))
    End Sub

    ''' <summary>
    ''' An action without /SERVICENAME shows the message box, then the window, and acts on nothing.
    ''' </summary>
    <Fact>
    Public Sub ActionWithoutServiceNameShowsTheMessageThenTheWindow()
        UseNewScm()
        Sc("create AdvancedSmartMoveSVC binPath= /opt/AdvancedSmartMoveSVC.exe")
        Sc("start AdvancedSmartMoveSVC")
        Dim dy_sMessage As String = ""
        AnswerDialog(Sub(dy_frmBox)
                         dy_sMessage = CStr(dy_frmBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dy_frmBox))
                         ClickButton(dy_frmBox, "OK")
                     End Sub)
        Dim dy_bWindow As Boolean = False
        WithWindow(Sub(dy_frm) dy_bWindow = dy_sMessage.Length > 0, "/STOP")
        Assert.Equal("No Service Name as Command.", dy_sMessage)
        Assert.True(dy_bWindow)
        Assert.Equal("RUNNING", ScState("AdvancedSmartMoveSVC"))
    End Sub

    ''' <summary>
    ''' Switches match in any case; a value may come in double quotes and hold spaces.
    ''' </summary>
    <Fact>
    Public Sub SwitchesMatchInAnyCaseWithQuotedValues()
        UseNewScm()
        Sc("create ""My Svc"" binPath= /opt/MySvc.exe")
        Sc("start ""My Svc""")
        RunExe("/stop '/servicename:""My Svc""'")
        Assert.Equal("STOPPED", ScState("My Svc"))
    End Sub

    ''' <summary>
    ''' An install over an existing registration stops it and replaces it with the new path and account.
    ''' </summary>
    <Fact>
    Public Sub InstallReplacesARunningRegistration()
        UseNewScm()
        Sc("create Svc binPath= /old/Svc.exe obj= .\old")
        Sc("start Svc")
        RunExe("/SERVICENAME:Svc /INSTALL /PATHEXENAME:/new/Svc.exe")
        Assert.Equal("STOPPED", ScState("Svc"))
        Assert.Contains("BINARY_PATH_NAME : /new/Svc.exe DISPLAY_NAME : Svc SERVICE_START_NAME : LocalSystem", ScConfig("Svc"))
    End Sub

    ''' <summary>
    ''' A password with "****" takes the saved one when the user is the saved user, and stays as given
    ''' for another user.
    ''' </summary>
    <Fact>
    Public Sub StarredPasswordTakesTheSavedOneOfTheSameUser()
        UseNewScm()
        Dim dy_sName As String = NewServiceName()
        RunExe("/SERVICENAME:" & dy_sName & " /INSTALL /USERNAME:bob /PASSWORT:pw1")
        RunExe("/SERVICENAME:" & dy_sName & " /INSTALL /USERNAME:bob /PASSWORT:****")
        Assert.Equal("bob|pw1", SavedAccount(dy_sName))
        RunExe("/SERVICENAME:" & dy_sName & " /INSTALL /USERNAME:eve /PASSWORT:****")
        Assert.Equal("eve|****", SavedAccount(dy_sName))
    End Sub

End Class
