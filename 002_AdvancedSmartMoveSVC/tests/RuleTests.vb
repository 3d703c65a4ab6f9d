Imports System.IO
Imports Xunit

''' <summary>
''' The rules the service's jobs rest on: load results, schedule matching, scan filters, duplicate
''' queueing and the retry limit.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Checks single rules behind the scan service one at a time: the result codes of
    ''' fkt_scanloadSettings, which interval settings match the current time, which files
    ''' fkt_scanproject queues, that a file name is queued only once, and how the task stack counts
    ''' failed conversions. Each test builds its own data folder, calls the routines directly and
    ''' reads the queue back through QueuedFiles, sorted by name.
    ''' </summary>
    <Fact>
    Public Sub ProjectLoadReturnCodes()
        NewDataFolder(JobTests.cProjectIni)
        fkt_scanloadSettings(True)

        ' Loading the same file again returns 1. A non-forced load with savetogglesvc=1 returns 2.
        Assert.Equal(1, fkt_scanloadSettings(True))
        WriteIni(JobTests.cProjectIni.Replace("savetogglesvc=0", "savetogglesvc=1"))
        Assert.Equal(2, fkt_scanloadSettings(False))
        ' A "; comment" line added to [Projects] makes a forced load return 0 and count one error.
        WriteIni(JobTests.cProjectIni.Replace("|P3=0", "|P3=0|; comment"))
        Assert.Equal(0, fkt_scanloadSettings(True))
        Assert.Equal(1, gl_iErrorCounter)
        File.Delete(Path.Combine(gl_sTestFolder, "AdvancedSmartMove.ini"))
        ' Without any INI file the result is 1 again.
        Assert.Equal(1, fkt_scanloadSettings(True))
    End Sub

    <Fact>
    Public Sub ScheduleMatchesEachInterval()
        NewDataFolder()
        ' Each case shifts the weekday, hour or minute away from now. Only weekly unshifted, daily
        ' on another weekday and hourly in another hour must queue, so daily ignores the weekday,
        ' hourly ignores the hour, and interval 4 never queues.
        Dim dy_aCases As (iInterval As Integer, iDayShift As Integer, iHourShift As Integer, iMinuteShift As Integer, sName As String)() = {
            (0, 0, 0, 0, "weekly"), (0, 1, 0, 0, "weeklyotherday"), (1, 1, 0, 0, "daily"), (1, 0, 1, 0, "dailyotherhour"),
            (2, 0, 1, 0, "hourly"), (2, 0, 0, 1, "hourlyotherminute"), (4, 0, 0, 0, "never")}

        For Each dy_Case In dy_aCases
            NewSourceFile(dy_Case.sName & "/" & dy_Case.sName & ".csv")
            ' Waits out the last two seconds of a minute, so the minute taken into dy_dNow is
            ' still current when the routine compares it.
            Do While Now.Second >= 58
                Threading.Thread.Sleep(200)
            Loop
            Dim dy_dNow As Date = Now
            ' Mod keeps the shifted values in range; for example, hour 23 shifted by 1 becomes 0.
            sub_ThreadScanRoutine(New cls_ListScanRoutineData With {.sProjectName = dy_Case.sName, .sSourcepath = Path.Combine(InFolder(), dy_Case.sName),
                .sFormatfile = "*", .iIntervalIndex = dy_Case.iInterval, .iWeekday = (dy_dNow.DayOfWeek + dy_Case.iDayShift) Mod 7,
                .iHour = (dy_dNow.Hour + dy_Case.iHourShift) Mod 24, .iMinute = (dy_dNow.Minute + dy_Case.iMinuteShift) Mod 60})
        Next

        Assert.Equal("daily.csv,hourly.csv,weekly.csv", QueuedFiles())
    End Sub

    <Fact>
    Public Sub ScanTakesMatchingRecentFreeFilesOnly()
        NewDataFolder()
        Dim dy_Project As New cls_ListScanRoutineData With {.sProjectName = "P1", .sSourcepath = InFolder(), .sFormatfile = "*.csv;*.xml",
            .iScanOnlyLastXHour = 2, .iBinfilemodus = 1, .iIntervalIndex = 3}
        For Each dy_sName As String In {"a.csv", "b.xml", "c.txt", "sub/d.csv"}
            NewSourceFile(dy_sName)
        Next
        ' Written five hours ago, which is outside the two-hour window set above.
        NewSourceFile("old.csv", 5)

        ' held.csv stays open for writing during the scan and must be skipped; the scan itself
        ' returns 0.
        Using dy_Held As New FileStream(NewSourceFile("held.csv"), FileMode.Append, FileAccess.Write, FileShare.Read)
            Assert.Equal(0, fkt_scanproject(dy_Project))
        End Using

        Assert.Equal("a.csv,b.xml,d.csv", QueuedFiles())
        ' A file in a subfolder carries that subfolder's name at the end of its parameters.
        Assert.EndsWith("sub""", gl_ListConvertFileStack.Single(Function(y) y.sFilename = "d.csv").sExeParameter)
        Assert.StartsWith("INDEX FILE DATABASE", File.ReadAllText(Path.Combine(gl_sTestFolder, "P1_Sourcefile.db")))
        ' With iScanOnlyLastXHour at 0 the age limit is off, so the now-closed held.csv and
        ' old.csv join the queue, while the files already queued are not added twice.
        dy_Project.iScanOnlyLastXHour = 0
        fkt_scanproject(dy_Project)
        Assert.Equal("a.csv,b.xml,d.csv,held.csv,old.csv", QueuedFiles())
    End Sub

    <Fact>
    Public Sub AQueuedNameIsNotQueuedAgain()
        NewDataFolder()
        NewSourceFile("x/same.csv")
        NewSourceFile("y/same.csv")
        Dim dy_Project As New cls_ListScanRoutineData With {.sProjectName = "P1", .sSourcepath = InFolder(), .sFormatfile = "*.csv", .iIntervalIndex = 3}

        fkt_scanproject(dy_Project)
        fkt_scanproject(dy_Project)

        ' Two files of the same name in different subfolders, scanned twice, give a single queue
        ' entry.
        Assert.Equal("same.csv", QueuedFiles())
    End Sub

    <Fact>
    Public Sub FailedConversionIsRetriedUpToTheLimit()
        NewDataFolder(JobTests.cProjectIni)
        fkt_scanloadSettings(True)
        NewSourceFile("gone1.csv")
        NewSourceFile("gone2.csv")
        fkt_scanproject(gl_ListScanRoutineData(0))
        For Each dy_Item In gl_ListConvertFileStack
            File.Delete(Path.Combine(InFolder(), dy_Item.sFilename))
        Next
        Dim dy_LastTry As cls_ListConvertFileStack = gl_ListConvertFileStack.Single(Function(y) y.sFilename = "gone1.csv")
        ' Starting at 5, this entry reaches 6 on its failed run and is dropped. The other file
        ' fails once and stays in the queue.
        dy_LastTry.iErrorCount = 5

        RunTaskStackUntil(Function() Not gl_ListConvertFileStack.Contains(dy_LastTry))

        Assert.Equal("gone2.csv", QueuedFiles())
        Assert.Equal({6, 1}, {dy_LastTry.iErrorCount, gl_ListConvertFileStack(0).iErrorCount})
        ' Each failed run adds one to gl_iErrorCounter.
        Assert.Equal(2, gl_iErrorCounter)
    End Sub

End Class
