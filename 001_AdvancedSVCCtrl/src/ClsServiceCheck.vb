Imports System.ServiceProcess

''' <summary>
''' Controls the services of one host through its Service Control Manager, by running Windows'
''' sc.exe and reading its answers. An empty host is this machine. A failure that a retry cannot
''' mend (host unreachable, access denied) throws, so that the callers' retry loops end.
''' </summary>
Public Class ClsServiceCheck

    Public Enum EServiceStatus
        SStart
        SStop
        SPause
        SContinuose
    End Enum

    ' sc's error codes
    Private Const ERROR_SERVICE_DOES_NOT_EXIST As Integer = 1060
    Private Const ERROR_SERVICE_NOT_ACTIVE As Integer = 1062
    Private Const RPC_S_SERVER_UNAVAILABLE As Integer = 1722

    ''' <summary>
    ''' Seconds StopService waits for the service to reach Stopped.
    ''' </summary>
    Private Const STOP_WAIT_SECONDS As Integer = 5

    ''' <summary>
    ''' "\\host " for sc, or "" for this machine.
    ''' </summary>
    Private ReadOnly m_sHost As String

    Public Sub New(ByVal sHost As String)
        m_sHost = If(String.IsNullOrEmpty(sHost), "", "\\" & sHost & " ")
    End Sub

    ''' <summary>
    ''' True when the Service Control Manager of the host cannot be reached.
    ''' </summary>
    Public ReadOnly Property ConnError As Boolean
        Get
            Try
                Return fkt_RunSC("query", "") <> 0
            Catch ex As InvalidOperationException
                Return True
            End Try
        End Get
    End Property

    Public Function StartService(ByVal sName As String) As Boolean
        Return fkt_RunSC("start", sName) = 0
    End Function

    ''' <summary>
    ''' True once the service is stopped, also when it was not running or is not installed. False
    ''' while it is still stopping after STOP_WAIT_SECONDS.
    ''' </summary>
    Public Function StopService(ByVal sName As String) As Boolean
        Dim dy_iState As Integer = fkt_QueryState(sName)
        If dy_iState = 0 OrElse dy_iState = ServiceControllerStatus.Stopped Then Return True
        If dy_iState <> ServiceControllerStatus.StopPending Then
            Dim dy_sOutput As String = ""
            Dim dy_iResult As Integer = fkt_RunSC("stop", sName, dy_sOutput)
            If dy_iResult <> 0 AndAlso dy_iResult <> ERROR_SERVICE_NOT_ACTIVE Then Throw New InvalidOperationException(dy_sOutput)
        End If
        Dim dy_dEnd As Date = Now.AddSeconds(STOP_WAIT_SECONDS)
        Do
            dy_iState = fkt_QueryState(sName)
            If dy_iState = 0 OrElse dy_iState = ServiceControllerStatus.Stopped Then Return True
            Threading.Thread.Sleep(250)
        Loop While Now < dy_dEnd
        Return False
    End Function

    Public Function PauseService(ByVal sName As String) As Boolean
        Return fkt_RunSC("pause", sName) = 0
    End Function

    Public Function ContinueService(ByVal sName As String) As Boolean
        Return fkt_RunSC("continue", sName) = 0
    End Function

    Public Function ServiceInstalled(ByVal sName As String) As Boolean
        Return fkt_QueryState(sName) <> 0
    End Function

    ''' <summary>
    ''' Registers sName as a service of its own process under the account sUser ("" is the local
    ''' system account). When sName is already installed, its registration gets the new account,
    ''' display name and, unless sPathExe is "", the new path. A new service without a path runs
    ''' "&lt;sName&gt;.exe" from this program's folder.
    ''' </summary>
    Public Function InstallService(ByVal sName As String, ByVal sDisplayName As String, ByVal sPathExe As String, ByVal sUser As String, ByVal sPassword As String) As Boolean
        Dim dy_sArgs As String = " DisplayName= """ & sDisplayName & """"
        If sUser.Length > 0 Then
            dy_sArgs &= " obj= """ & sUser & """ password= """ & sPassword & """"
        Else
            dy_sArgs &= " obj= LocalSystem"
        End If
        If ServiceInstalled(sName) Then
            If sPathExe.Length > 0 Then dy_sArgs &= " binPath= """ & sPathExe & """"
            Return fkt_RunSC("config", sName, , dy_sArgs) = 0
        End If
        If sPathExe.Length = 0 Then sPathExe = gl_sPathApplication & "\" & sName & ".exe"
        Return fkt_RunSC("create", sName, , dy_sArgs & " type= own binPath= """ & sPathExe & """") = 0
    End Function

    Public Function UninstallService(ByVal sName As String) As Boolean
        Return fkt_RunSC("delete", sName) = 0
    End Function

    ''' <summary>
    ''' Throws InvalidOperationException when the service is not installed.
    ''' </summary>
    Public Function GetServiceState(ByVal sName As String) As ServiceControllerStatus
        Dim dy_iState As Integer = fkt_QueryState(sName)
        If dy_iState = 0 Then Throw New InvalidOperationException("Service " & sName & " is not installed.")
        Return CType(dy_iState, ServiceControllerStatus)
    End Function

    ''' <summary>
    ''' The STATE number sc reports (the values of ServiceControllerStatus), or 0 when the service
    ''' is not installed.
    ''' </summary>
    Private Function fkt_QueryState(ByVal sName As String) As Integer
        Dim dy_sOutput As String = ""
        Dim dy_iResult As Integer = fkt_RunSC("query", sName, dy_sOutput)
        If dy_iResult = ERROR_SERVICE_DOES_NOT_EXIST Then Return 0
        Dim dy_mState As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(dy_sOutput, "STATE\s*:\s*(\d+)")
        If dy_iResult <> 0 OrElse Not dy_mState.Success Then Throw New InvalidOperationException(dy_sOutput)
        Return CInt(dy_mState.Groups(1).Value)
    End Function

    ''' <summary>
    ''' Runs "sc [\\host] sCommand ["sName"] sOptions" and returns 0, or the error code it reports;
    ''' sOutput gets what it printed. Throws when the host cannot be reached.
    ''' </summary>
    Private Function fkt_RunSC(ByVal sCommand As String, ByVal sName As String, Optional ByRef sOutput As String = "", Optional ByVal sOptions As String = "") As Integer
        Dim dy_sName As String = If(sName.Length > 0, " """ & sName & """", "")
        Dim dy_psi As New ProcessStartInfo("sc", m_sHost & sCommand & dy_sName & sOptions) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
        Using dy_pProcess As Process = Process.Start(dy_psi)
            sOutput = dy_pProcess.StandardOutput.ReadToEnd()
            dy_pProcess.WaitForExit()
            If dy_pProcess.ExitCode = 0 Then Return 0
        End Using
        ' sc names the Windows error code in its text ("FAILED 1060:").
        Dim dy_mError As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sOutput, "FAILED (\d+)")
        If dy_mError.Success AndAlso CInt(dy_mError.Groups(1).Value) = RPC_S_SERVER_UNAVAILABLE Then Throw New InvalidOperationException(sOutput)
        Return If(dy_mError.Success, CInt(dy_mError.Groups(1).Value), -1)
    End Function

End Class
