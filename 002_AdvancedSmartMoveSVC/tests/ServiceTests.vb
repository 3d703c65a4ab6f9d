Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit

''' <summary>
''' The service starts with its licence gate in force, and a stop ends all its threads.
''' </summary>
Public Class ServiceTests

    ''' <summary>
    ''' Starts the service object through its protected OnStart by reflection and checks, from the
    ''' event log and private fields, that the start ends at the licence gate. It also checks that
    ''' sub_ThreadingStop returns 0 and ends every thread that sub_ThreadingStart ran.
    ''' </summary>
    <Fact>
    Public Sub StartStopsAtTheLicenceGateAndLogsTheDemo()
        NewDataFolder()
        Dim dy_Service As New AdvancedSmartMoveSVC

        GetType(AdvancedSmartMoveSVC).GetMethod("OnStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dy_Service, {New String() {}})

        Dim dy_sLog As String = EventLogText()
        Assert.True(gl_bDemoVersion)
        ' The demo message is logged three times and fkt_main reports a fault. No start message
        ' follows, and tm_StartRedundance stays Nothing.
        Assert.Equal(3, Regex.Matches(dy_sLog, "DEMOVERSION --> NO WINDOWS SERVICE FUNCTION").Count)
        Assert.Contains("Get Fault from from subroutine fkt_main", dy_sLog)
        Assert.DoesNotContain("Service started", dy_sLog)
        Assert.Null(PrivateField(GetType(AdvancedSmartMoveSVC), "tm_StartRedundance", dy_Service))
    End Sub

    <Fact>
    Public Sub StopAfterTheLicenceGateEndsWithoutFault()
        NewDataFolder()
        ' Stopped at the licence gate, the service never started its scan threads.
        ThreadsFileScannerStartUps = Nothing

        ' Without a start-up thread, the stop returns 0 and never reaches the scan-thread stop
        ' routine.
        Assert.Equal(0, sub_ThreadingStop())

        Assert.DoesNotContain("fkt_ScanRoutineThreadsStop", EventLogText())
    End Sub

    <Fact>
    Public Sub StopEndsEveryThreadThatStartStarted()
        NewDataFolder("[Settings]|InstanceCounterTotal=1|[Projects]|P1=1|[P1]|ProjectActive=1|sourcepath={in}|intervalindex=3")
        fkt_scanloadSettings(True)
        sub_ThreadingStart()
        Dim dy_dEnd As Date = Now.AddSeconds(10)
        ' Waits up to 10 s for the project's scan thread to exist and run.
        Do Until ThreadsFileScanner.Count > 0 AndAlso ThreadsFileScanner.Last.IsAlive OrElse Now > dy_dEnd
            Thread.Sleep(50)
        Loop
        ' Collects the start-up thread, the last scan thread and the private settings and
        ' task-stack threads before stopping.
        Dim dy_aStarted As New List(Of Thread) From {ThreadsFileScannerStartUps, ThreadsFileScanner.Last,
            PrivateField(GetType(mod_multithreading), "ThreadReadSettings"), PrivateField(GetType(mod_multithreading), "ThreadRunTaskStack")}
        Assert.All(dy_aStarted, Sub(t) Assert.True(t.IsAlive))

        Assert.Equal(0, sub_ThreadingStop())

        dy_dEnd = Now.AddSeconds(5)
        ' Threads may end after sub_ThreadingStop returns, so they get up to 5 s.
        Do While dy_aStarted.Any(Function(t) t.IsAlive) AndAlso Now < dy_dEnd
            Thread.Sleep(50)
        Loop
        Assert.All(dy_aStarted, Sub(t) Assert.False(t.IsAlive))
    End Sub

End Class
