Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>
''' The service's jobs behind the licence gate, begun by the routines the service calls
''' after it.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Runs the service's settings load, scheduled scan, task stack, converter watchdog and error
    ''' restart against the temporary data folder from NewDataFolder, and checks the module globals
    ''' and the INI, status and event-log files they leave. Most tests first load cProjectIni with
    ''' fkt_scanloadSettings(True), which fills gl_ListScanRoutineData. The scan routines read that
    ''' list and fill gl_ListConvertFileStack, which the task stack then empties. cProjectIni holds
    ''' INI lines joined by "|": P1 is fully set, P2 has only ProjectActive and so gets defaults,
    ''' and P3 is listed with 0 in [Projects] and is skipped despite its own ProjectActive=1.
    ''' </summary>
    Friend Const cProjectIni As String = "[Settings]|savetogglesvc=0|ErrorCountMAXService=3|EventlogRateBit=30|InstanceCounterTotal=2|TerminationTimeServiceMIN=1" &
                                         "|[Projects]|P1=1|P2=1|P3=0" &
                                         "|[P1]|ProjectActive=1|sourcepath={in}|formatfile=*.csv|intervalindex=3|weekday=2|hour=9|minute=30|ScanOnlyLastXHour=2|binfilemodus=0" &
                                         "|[P2]|ProjectActive=1|[P3]|ProjectActive=1"

    <Fact>
    Public Sub ProjectLoadReadsEveryActiveProject()
        NewDataFolder(cProjectIni)

        ' A first load of this INI returns 3.
        Assert.Equal(3, fkt_scanloadSettings(True))

        Assert.Equal({"P1", "P2"}, gl_ListScanRoutineData.Select(Function(y) y.sProjectName))
        With gl_ListScanRoutineData(0)
            Assert.Equal({InFolder(), "*.csv"}, {.sSourcepath, .sFormatfile})
            Assert.Equal({3, 2, 9, 30, 2, 0}, {.iIntervalIndex, .iWeekday, .iHour, .iMinute, .iScanOnlyLastXHour, .iBinfilemodus})
        End With
        With gl_ListScanRoutineData(1)
            ' P2 gives the loader's defaults: empty source path, format *, hour 8 and a two-hour
            ' scan window.
            Assert.Equal({"", "*"}, {.sSourcepath, .sFormatfile})
            Assert.Equal({0, 0, 8, 0, 2, 0}, {.iIntervalIndex, .iWeekday, .iHour, .iMinute, .iScanOnlyLastXHour, .iBinfilemodus})
        End With
        ' The [Settings] values ErrorCountMAXService, InstanceCounterTotal and
        ' TerminationTimeServiceMIN reach their globals.
        Assert.Equal({3, 2, 1}, {gl_iErrorCounterMAX, gl_iInstanceCounterTotal, gl_iTerminationTimeMIN})
        ' [P1] has no savetogglesvc in cProjectIni, so this "0" was written there by the load.
        Assert.Equal("0", IniValue("AdvancedSmartMove.ini", "P1", "savetogglesvc"))
    End Sub

    <Fact>
    Public Sub SettingsReloadFollowsTheSaveToggle()
        NewDataFolder(cProjectIni)
        fkt_scanloadSettings(True)
        ' With the toggle still 0, an edited minute is not read back: the call returns 1 and P1
        ' keeps minute 30.
        WriteIni(cProjectIni.Replace("minute=30", "minute=45"))
        Assert.Equal(1, fkt_scanloadSettings(False))
        Assert.Equal(30, gl_ListScanRoutineData(0).iMinute)

        ' Setting savetogglesvc=1 makes the next load reread the projects, which returns 3, and
        ' resets the toggle to 0 in [Settings].
        WriteIni(cProjectIni.Replace("minute=30", "minute=45").Replace("savetogglesvc=0", "savetogglesvc=1"))

        Assert.Equal(3, fkt_scanloadSettings(False))
        Assert.Equal(45, gl_ListScanRoutineData(0).iMinute)
        Assert.Equal("0", IniValue("AdvancedSmartMove.ini", "Settings", "savetogglesvc"))
    End Sub

    <Fact>
    Public Sub ScheduledScanQueuesTheProjectsFiles()
        NewDataFolder(cProjectIni)
        fkt_scanloadSettings(True)
        Dim dy_sFile As String = NewSourceFile("a.csv")

        ' Runs P1's scan routine once on the test thread. It must queue the new file and leave
        ' "End Thread" as P1's status.
        sub_ThreadScanRoutine(gl_ListScanRoutineData(0))

        Dim dy_Item As cls_ListConvertFileStack = gl_ListConvertFileStack.Single()
        ' Backslashes in sExeFile are turned into slashes, so the path compares with the result of
        ' Path.Combine on this platform.
        Assert.Equal({"P1", "a.csv", Path.Combine(New cls_ThisApp().AppPath, "AdvancedSmartMove.exe")},
                     {dy_Item.sProjectName, dy_Item.sFilename, dy_Item.sExeFile.Replace("\", "/")})
        ' The parameters name the project, the full source path and an empty subfolder, because
        ' the file lies directly in the source folder.
        Assert.Equal(" /STARTSFROMSERVICE  /PROJECT:""P1"" /SOURCE:""" & dy_sFile & """ /SUBFOLDER:""""", dy_Item.sExeParameter)
        Assert.Equal("End Thread", IniValue("Status.ini", "P1", "Status"))
    End Sub

    <Fact>
    Public Sub TaskStackConvertsEveryQueuedFile()
        NewDataFolder(cProjectIni)
        fkt_scanloadSettings(True)
        NewSourceFile("a.csv")
        NewSourceFile("b.csv")
        NewSourceFile("c.csv")
        fkt_scanproject(gl_ListScanRoutineData(0))

        ' Returns the highest gl_iInstanceCounterActive seen. With InstanceCounterTotal=2 it must
        ' stay between 1 and 2.
        Dim dy_iMostActive As Integer = RunTaskStackUntil(Function() gl_ListConvertFileStack.Count = 0)

        Assert.Equal(0, gl_ListConvertFileStack.Count)
        For Each dy_sName As String In {"a.csv", "b.csv", "c.csv"}
            ' Each file's data must show up under converted/P1 under its own name.
            Assert.Equal("data of " & dy_sName, File.ReadAllText(Path.Combine(gl_sTestFolder, "converted", "P1", dy_sName)))
        Next
        Assert.InRange(dy_iMostActive, 1, 2)
        Assert.Equal(0, gl_iErrorCounter)
        Assert.Equal("waiting for next file...", IniValue("Status.ini", "P1", "Status"))
    End Sub

    <Fact>
    Public Sub HungConverterIsEnded()
        NewDataFolder(cProjectIni)
        fkt_scanloadSettings(True)
        Dim dy_sHung As String = Path.Combine(gl_sTestFolder, "AdvancedSmartMove.exe")
        ' A script that sleeps for two minutes acts as a converter that never finishes, and chmod
        ' +x makes it runnable.
        File.WriteAllText(dy_sHung, "#!/usr/bin/python3" & vbLf & "import time" & vbLf & "time.sleep(120)" & vbLf)
        RunProgram("chmod", "+x " & dy_sHung)

        ' With a 1000 ms limit, fkt_startandwait returns 1 and the process has exited by the time
        ' it returns.
        Assert.Equal(1, fkt_startandwait(dy_sHung, "", 1000))
        Assert.True(dy_oExterneAnwendung.HasExited)

        ' tm_terminatetime is a private static property of mod_scanroutine, reached by reflection.
        ' Its interval is cut to 1.5 s before the converter runs.
        Dim dy_Timer As Timers.Timer = GetType(mod_scanroutine).GetProperty("tm_terminatetime", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        dy_Timer.Interval = 1500
        Dim dy_Item As New cls_ListConvertFileStack With {.sProjectName = "P1", .sFilename = "a.csv", .sExeFile = dy_sHung, .sExeParameter = ""}

        Assert.True(fkt_StartSoftwareForConverting(dy_Item) > 0)
        Assert.True(dy_oExterneAnwendung.HasExited)
        ' The hung converter must be ended, the kill logged, and one error counted.
        Assert.Contains("KILL Software... ", EventLogText())
        Assert.Equal(1, gl_iErrorCounter)
    End Sub

    <Fact>
    Public Sub TooManyErrorsRestartTheServiceThroughAdvancedSVCCtrl()
        NewDataFolder(cProjectIni)
        fkt_scanloadSettings(True)
        ' Points the sc tool at a folder inside this test's data folder.
        Environment.SetEnvironmentVariable("SCM_STUB_DIR", Path.Combine(gl_sTestFolder, "scm"))
        RunProgram("sc", "create AdvancedSmartMoveSVC binPath= " & Path.Combine(New cls_ThisApp().AppPath, "AdvancedSmartMoveSVC.exe"))
        RunProgram("sc", "start AdvancedSmartMoveSVC")
        ' Puts the error counter at its limit, so the next settings load takes the restart path.
        gl_iErrorCounter = gl_iErrorCounterMAX

        fkt_scanloadSettings(False)

        ' That load must reset the counter, log the restart from source AdvancedSVCCtrl naming
        ' mod_restart.fkt_RestartService and the service, and leave the service running.
        Assert.Equal(0, gl_iErrorCounter)
        Dim dy_sLog As String = EventLogText()
        Assert.Contains("Restart Service... ", dy_sLog)
        Assert.Contains("Source: AdvancedSVCCtrl", dy_sLog)
        Assert.Contains("mod_restart.fkt_RestartService" & vbLf & "AdvancedSmartMoveSVC", dy_sLog)
        Assert.Contains("RUNNING", RunProgram("sc", "query AdvancedSmartMoveSVC"))
    End Sub

End Class
