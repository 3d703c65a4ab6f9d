' Runs the service's background work on its own threads: a settings reader, a startup loop that
' launches scan threads per active project, and a task stack that converts queued files in batches
' on worker threads. sub_ThreadingStart starts the settings reader, then the task stack, then the
' startup loop, and sub_ThreadingStop ends them again. The settings reader stops and restarts the
' startup loop and its scan threads whenever fkt_scanloadSettings returns a value above 1. The
' startup loop and the scan threads share gl_ListScanRoutineActiveRunningCounter, which caps how
' many projects scan at once. Converter threads report back to the task stack through Interlocked
' counters and gl_ListConvertFileStackToDelete.
Imports System.Threading

Module mod_multithreading
    ''' <summary>
    ''' Every scan thread the startup loop has created; a project's iThreadID is its index here, so
    ''' entries are only appended, never removed or reordered in this module.
    ''' </summary>
    Public ThreadsFileScanner As List(Of Thread) = New List(Of Thread)
    Public ThreadsFileConverter As List(Of Thread) = New List(Of Thread)
    ''' <summary>
    ''' Converter threads of the current task-stack pass; a stack item's iThreadID indexes this
    ''' list, and it is emptied at the start and end of each pass.
    ''' </summary>
    Public ThreadsFileConverterActive As List(Of Thread) = New List(Of Thread)
    ''' <summary>
    ''' Next free index in ThreadsFileScanner; only the startup thread advances it, right after each
    ''' Add, and it is never reset.
    ''' </summary>
    Dim dy_iThreadID As Integer = 0
    ''' <summary>
    ''' Next free index in ThreadsFileConverterActive, kept in step with its Add calls and reset to
    ''' 0 with each pass.
    ''' </summary>
    Dim dy_iThreadFileConverterActiveID As Integer = 0


    Private ThreadReadSettings As Threading.Thread
    Private ThreadRunTaskStack As Threading.Thread
    Public ThreadsFileScannerStartUps As Thread

    ''' <summary>
    ''' Polled by the task-stack thread between steps; True makes it finish the current pass, clean
    ''' up and exit.
    ''' </summary>
    Dim dy_bThreadRunTaskStackSTOP As Boolean = False

    ''' <summary>
    ''' Items a converter thread has finished with (converted, or failed too often) and that get
    ''' removed from gl_ListConvertFileStack after the pass.
    ''' </summary>
    Dim gl_ListConvertFileStackToDelete As List(Of cls_ListConvertFileStack) = New List(Of cls_ListConvertFileStack)
    ''' <summary>
    ''' Converter threads of the current pass that have ended; the pass is over when it equals the
    ''' snapshot size.
    ''' </summary>
    Private gl_iFileActiveFinishedCount As Integer

    ''' <summary>
    ''' Returns 0 when everything stopped, 1 when fkt_ScanRoutineThreadsStop reported failure (it
    ''' returns 0 from its own Catch) or when this method threw.
    ''' </summary>
    Function sub_ThreadingStop() As Integer
10:
        Dim sb As New Text.StringBuilder
20:
        sb.Append("mod_multithreading.sub_ThreadingStop").AppendLine()
30:
        Dim iResult As Integer = 0

        Try
            ' The settings reader ends first, so it cannot start the scan threads again while they
            ' are being stopped. The task stack, with the converter threads of its pass, ends too,
            ' so no thread that sub_ThreadingStart started keeps the process alive.
            If ThreadReadSettings IsNot Nothing Then
                ' Abort raises ThreadAbortException inside the target thread, and Join waits until
                ' that thread has actually ended before the next group is stopped.
                ThreadReadSettings.Abort()
                ThreadReadSettings.Join()
            End If
            ' Any Integer other than 0 counts as success here, so only the failure result of the
            ' scan stop is turned into 1.
            If fkt_ScanRoutineThreadsStop() = 0 Then iResult = 1
            ' The flag is set before the abort so a task stack that only checks the flag would
            ' also leave its loop.
            dy_bThreadRunTaskStackSTOP = True
            If ThreadRunTaskStack IsNot Nothing Then
                ThreadRunTaskStack.Abort()
                ThreadRunTaskStack.Join()
            End If
            ' The task stack is already joined here, so this list is no longer added to or cleared
            ' while it is being walked.
            For Each dy_Thread As Thread In ThreadsFileConverterActive
                dy_Thread.Abort()
            Next
210:
        Catch ex As Exception
220:
            sb.Append("Error line: " & Err.Erl).AppendLine()
230:
            sb.Append(ex.ToString).AppendLine()
240:
            clsLog.Eventlog(sb, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
250:
            ' A failure of the stop sequence itself is reported as 1, the same value as a failed
            ' scan stop.
            Return 1
        End Try
270:
        Return iResult
    End Function
    ''' <summary>
    ''' The settings reader starts first but sleeps a minute before its first check, so the startup
    ''' loop launched last is running long before any settings-driven restart.
    ''' </summary>
    Sub sub_ThreadingStart()
10:
        Dim sb_1 As New Text.StringBuilder
20:
        Dim sb_2 As New Text.StringBuilder
30:

40:
        sb_1.Append("mod_multithreading.sub_ThreadingStart").AppendLine()
50:
        Try
60:

            ' start thread for Readung Settings 
            ThreadReadSettings = New Thread(AddressOf Sub_ThreadsReadSettings)
70:
            ThreadReadSettings.Priority = ThreadPriority.Normal
80:
            ThreadReadSettings.Start() 'Starting my Thread

90:
            ' Any queued files left from a previous run are dropped before the task stack takes
            ' its first snapshot.
            gl_ListConvertFileStack.Clear()

100:
            ' start thread for running tasks in stack
            dy_bThreadRunTaskStackSTOP = False
            ' The stop flag is cleared just above, because a previous sub_ThreadingStop left it
            ' True and the new thread would then end after its first check.
            ThreadRunTaskStack = New Thread(AddressOf Sub_ThreadRunTaskStack)
110:
            ThreadRunTaskStack.Priority = ThreadPriority.Normal
120:
            ThreadRunTaskStack.Start() 'Starting my Thread

130:
            ' The return value is ignored; a failure is only logged inside
            ' fkt_ScanRoutineThreadsStart.
            Call fkt_ScanRoutineThreadsStart()
140:
        Catch ex As Exception
150:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
160:
            sb_1.Append(ex.ToString).AppendLine()
170:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
180:
        End Try
    End Sub
    ''' <summary>
    ''' Polls the settings for the life of the service and restarts the scanning threads when
    ''' fkt_scanloadSettings returns more than 1.
    ''' </summary>
    Private Sub Sub_ThreadsReadSettings()
10:
        Dim sb_1 As New Text.StringBuilder
20:
30:
        sb_1.Append("mod_multithreading.Sub_ThreadsReadSettings").AppendLine()
40:

50:
        Try
            Dim iResult As String
60:
            Dim sMsg As String = "Start Thread for Reading settings"
70:
            clsLog.Eventlog(sMsg, EventLogEntryType.Information, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, False)
80:
            ' The first check is delayed by 60 seconds after start.
            Thread.Sleep(60000)
100:
            ' Not 0 is -1, which is True, so the loop only ends when the thread is aborted or an
            ' exception leaves it.
            While Not 0
110:
                iResult = fkt_scanloadSettings(False)
120:
                ' iResult is a String, so the result of fkt_scanloadSettings is converted back to
                ' a number for these comparisons; 0 or 1 leaves the threads running as they are.
                If iResult > 1 Then
130:
                    If iResult >= 2 Then
140:
                        ' Stopping aborts and joins the startup thread and aborts the scan
                        ' threads, so the restart below uses the new settings without two startup
                        ' loops running at once.
                        fkt_ScanRoutineThreadsStop()
150:
                        ' The three-second pause lies between the stop and the new startup thread.
                        Thread.Sleep(3000)
160:
                        fkt_ScanRoutineThreadsStart()
170:
                    End If
180:
                End If
190:
                ' After the first minute, settings are checked again every 20 seconds.
                Thread.Sleep(20000)
200:
            End While
        Catch ex As Exception
220:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
230:
            sb_1.Append(ex.ToString).AppendLine()
240:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
250:
        End Try
    End Sub
    ''' <summary>
    ''' Creates a fresh startup thread and returns 1, or False (0) when creating or starting it
    ''' threw; the previous reference in ThreadsFileScannerStartUps is overwritten.
    ''' </summary>
    Private Function fkt_ScanRoutineThreadsStart() As Integer
10:
        Dim sb_1 As New Text.StringBuilder
20:
30:
        sb_1.Append("mod_multithreading.fkt_ScanRoutineThreadsStart").AppendLine()
40:

        Try

60:
            Dim sMsg As String = "Start Thread for scanning folder: fkt_ScanRoutineThreadsStart()"
70:
            clsLog.Eventlog(sMsg, EventLogEntryType.Warning, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, False)

140:
            ThreadsFileScannerStartUps = New Thread(AddressOf sub_ThreadScanRoutineStartUps)
150:
            ThreadsFileScannerStartUps.Priority = ThreadPriority.Normal
160:
            ThreadsFileScannerStartUps.Start() 'Starting my Thread

230:
            Return 1
        Catch ex As Exception
250:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
260:
            sb_1.Append(ex.ToString).AppendLine()
270:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
280:
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loops forever over gl_ListScanRoutineData and starts a scan thread for each active project
    ''' that is not already running, holding the number of running projects below
    ''' gl_iScanRoutineCounter.
    ''' </summary>
    Public Sub sub_ThreadScanRoutineStartUps()
10:
        Dim sb_1 As New Text.StringBuilder
20:
        Dim sb_2 As New Text.StringBuilder
30:
        sb_1.Append("mod_multithreading.sub_ThreadScanRoutineStartUps").AppendLine()
        sb_2.Append("mod_multithreading.sub_ThreadScanRoutineStartUps").AppendLine()
40:
50:

        Dim i As Integer
        Try
60:
70:
80:
90:
            ' The running list is emptied on every (re)start because scan threads aborted by a
            ' stop may never reach the line where they remove themselves.
            SyncLock gl_ListScanRoutineActiveRunningCounter
                gl_ListScanRoutineActiveRunningCounter.Clear()
            End SyncLock
100:
            ' The limit is capped at one more than the project count; since each project name
            ' enters the running list at most once, a cap that high never blocks. Example: 3
            ' projects and a limit of 10 gives 4.
            If gl_iScanRoutineCounter >= gl_ListScanRoutineData.Count + 1 Then gl_iScanRoutineCounter = gl_ListScanRoutineData.Count + 1
110:
            sb_2.Append("gl_ListScanRoutineData.Count: " & gl_ListScanRoutineData.Count).AppendLine()
120:
            sb_2.Append("gl_ListScanRoutineActiveRunningCounter.Count: " & gl_ListScanRoutineActiveRunningCounter.Count).AppendLine()
130:
            sb_2.Append("gl_iScanRoutineCounter: " & gl_iScanRoutineCounter).AppendLine()
140:
            clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events2ScanFunction, EventLogEntryType.Information, True)
150:
            While Not 0

160:
                sb_2.Clear()
170:
                sb_2.Append("mod_multithreading.sub_ThreadScanRoutineStartUps").AppendLine()
180:
                ' The project count is read again on every pass, so projects added to the list are
                ' picked up on the next pass.
                For i = 0 To gl_ListScanRoutineData.Count - 1
190:
                    sb_2.Append("> i: " & i).AppendLine()
200:
                    sb_2.Append("gl_ListScanRoutineData(i).sProjectName: " & gl_ListScanRoutineData(i).sProjectName).AppendLine()
210:
                    sb_2.Append("gl_ListScanRoutineActiveRunningCounter.Count:" & gl_ListScanRoutineActiveRunningCounter.Count.ToString).AppendLine()
220:
                    sb_2.Append("gl_iScanRoutineCounter:" & gl_iScanRoutineCounter.ToString).AppendLine()

230:
                    ' The running list is read here without a lock, so the count may change while
                    ' this check is made.
                    If gl_ListScanRoutineActiveRunningCounter.Count < gl_iScanRoutineCounter Then
240:

                        Dim dy_ListScanRoutineDataActiveRunning As New List(Of cls_ListScanRoutineData)
250:
                        SyncLock gl_ListScanRoutineActiveRunningCounter
                            ' One scan thread per project name at a time: a project whose name is
                            ' already in the running list is skipped.
                            dy_ListScanRoutineDataActiveRunning = gl_ListScanRoutineActiveRunningCounter.FindAll(Function(y As cls_ListScanRoutineData) y.sProjectName = gl_ListScanRoutineData(i).sProjectName)
                        End SyncLock

260:
                        sb_2.Append(">> i: " & i).AppendLine()
270:
                        sb_2.Append("gl_ListScanRoutineData(i).sProjectName: " & gl_ListScanRoutineData(i).sProjectName).AppendLine()
280:
                        sb_2.Append("gl_ListScanRoutineData(i).bProjectActive:" & gl_ListScanRoutineData(i).bProjectActive.ToString).AppendLine()
290:
                        sb_2.Append("dy_ListScanRoutineDataActiveRunning.count:" & dy_ListScanRoutineDataActiveRunning.Count.ToString).AppendLine()
300:
                        ' The IsNothing test only guards the case where FindAll gave nothing back;
                        ' an empty result means the project is free to start.
                        If gl_ListScanRoutineData(i).bProjectActive = True And (IsNothing(dy_ListScanRoutineDataActiveRunning) = True OrElse dy_ListScanRoutineDataActiveRunning.Count = 0) Then
310:
                            SyncLock gl_ListScanRoutineActiveRunningCounter
                                gl_ListScanRoutineActiveRunningCounter.Add(gl_ListScanRoutineData(i))
                            End SyncLock
320:
                            sb_2.Append(">>> i: " & i).AppendLine()
330:
                            sb_2.Append("gl_ListScanRoutineData(i).sProjectName: " & gl_ListScanRoutineData(i).sProjectName).AppendLine()
340:
                            sb_2.Append("gl_ListScanRoutineActiveRunningCounter.count:" & gl_ListScanRoutineActiveRunningCounter.Count.ToString).AppendLine()

350:
                            Dim sMsg As String = "Total projects in stack: " & gl_ListScanRoutineActiveRunningCounter.Count.ToString & "    active Project for starting: >" & gl_ListScanRoutineData(i).sProjectName & "<"
360:
                            ' The index is recorded before the thread is added, which holds only
                            ' because dy_iThreadID equals ThreadsFileScanner.Count at this point.
                            gl_ListScanRoutineData(i).iThreadID = dy_iThreadID
370:
                            Dim dy_ItemScanRoutineData As New cls_ListScanRoutineData
380:
                            dy_ItemScanRoutineData = gl_ListScanRoutineData(i)
390:
                            ' The item goes to the new thread as the Start argument, and the
                            ' thread takes it back out of the running list when it ends.
                            ThreadsFileScanner.Add(New Thread(AddressOf sub_ThreadScanRoutine))
400:
                            ' Scan threads run below normal priority, so the settings reader and
                            ' the task stack are favored.
                            ThreadsFileScanner(dy_iThreadID).Priority = ThreadPriority.BelowNormal
410:
                            ThreadsFileScanner(dy_iThreadID).Start(dy_ItemScanRoutineData)
420:
                            dy_iThreadID = dy_iThreadID + 1
430:
                        Else
440:
                            ' -1 is the value fkt_ScanRoutineThreadsStop treats as no thread to
                            ' abort for this project.
                            gl_ListScanRoutineData(i).iThreadID = -1
450:
                        End If
460:
                    Else
470:
                        ' When the running list has reached the limit, this waits, calling
                        ' Wait(2000) per round, until a scan thread has removed its project.
                        Do Until gl_ListScanRoutineActiveRunningCounter.Count < gl_iScanRoutineCounter
480:
                            Call Wait(2000)
490:
                        Loop
500:
                        ' Stepping i back makes the Next below return to the same project, so it
                        ' is not skipped while the loop was full. Example: at i = 2 the wait ends,
                        ' i becomes 1, Next makes it 2 again.
                        i = i - 1
510:
                        ' At i = 0 the step back is undone, so the Next moves on to project 1 and
                        ' project 0 is retried only on the next pass of the While loop.
                        If i < 0 Then i = 0
520:

                    End If

530:
                    ' Wait(5000) is called after every project, full or not, so a pass over n
                    ' projects takes n such calls.
                    Call Wait(5000)
540:
                Next
550:
            End While
        Catch ex As Exception
570:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
580:
            sb_1.Append(ex.ToString).AppendLine()
590:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
600:
        End Try
    End Sub

    ''' <summary>
    ''' Aborts the startup thread and every recorded scan thread, then waits for them; returns 1, or
    ''' False (0) when the routine itself threw.
    ''' </summary>
    Private Function fkt_ScanRoutineThreadsStop() As Integer
10:
        Dim sb_1 As New Text.StringBuilder
30:
        sb_1.Append("mod_multithreading.fkt_ScanRoutineThreadsStop").AppendLine()
40:

        Try
            Dim i As Integer
            ' The startup thread ends first, so it starts no scan thread while they are being
            ' aborted. It is not there when the scan threads were never started.
            If ThreadsFileScannerStartUps IsNot Nothing Then
                ThreadsFileScannerStartUps.Abort()
                ThreadsFileScannerStartUps.Join()
            End If
50:

            ' Only projects with a recorded iThreadID of 0 or more are aborted; an abort failure
            ' for one thread is swallowed so the rest still get stopped.
            For i = 0 To gl_ListScanRoutineData.Count - 1
60:
                If gl_ListScanRoutineData(i).iThreadID >= 0 Then
70:
                    Try
80:
                        ThreadsFileScanner(gl_ListScanRoutineData(i).iThreadID).Abort()
90:
                        Call fkt_setstatus(gl_ListScanRoutineData(i), "Thread to Stop")
100:
                    Catch ex As Exception
110:
                    End Try
120:
                End If
130:
            Next

140:
            ' Second round: every scan thread that was just aborted is polled until it reports
            ' Aborted.
            If IsNothing(gl_ListScanRoutineData) = False AndAlso gl_ListScanRoutineData.Count > 0 Then
150:
                For i = 0 To gl_ListScanRoutineData.Count - 1
160:
                    If gl_ListScanRoutineData(i).iThreadID >= 0 Then
170:
                        ' A thread in WaitSleepJoin is polled again; any other non-Aborted state,
                        ' such as Stopped or Running, gets one more Abort and the wait moves on to
                        ' the next project.
                        Do While Not ThreadsFileScanner(gl_ListScanRoutineData(i).iThreadID).ThreadState = ThreadState.Aborted

180:
                            If ThreadsFileScanner(gl_ListScanRoutineData(i).iThreadID).ThreadState = ThreadState.WaitSleepJoin Then

                            Else
190:
                                ThreadsFileScanner(gl_ListScanRoutineData(i).iThreadID).Abort()
200:
                                Call fkt_setstatus(gl_ListScanRoutineData(i), "Stopped Thread")
210:
                                Exit Do
                            End If
230:
                        Loop
240:
                    End If
250:
                Next
260:
            End If
270:
280:
            Return 1
        Catch ex As Exception
300:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
310:
            sb_1.Append(ex.ToString).AppendLine()
320:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
330:
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks a project's schedule once against the current time, scans when it matches, and ends;
    ''' the startup loop keeps launching new threads, so the check repeats on each pass.
    ''' </summary>
    Sub sub_ThreadScanRoutine(dy_ItemScanRoutineData As cls_ListScanRoutineData)
10:
        Dim sb_1 As New Text.StringBuilder
        Dim sb_2 As New Text.StringBuilder
30:
        sb_1.Append("mod_multithreading.sub_ThreadScanRoutine").AppendLine()
40:
        sb_1.Append(dy_ItemScanRoutineData.sProjectName).AppendLine()
50:

        Try

            sb_2.Append("Startet Folder Scan Thread for Project: >" & dy_ItemScanRoutineData.sProjectName & "<").AppendLine()
            clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, True)

80:
            ' The time is read once, so all checks below compare the same moment; DayOfWeek gives
            ' 0 for Sunday through 6 for Saturday.
            Dim iWeekday As Integer = Now.DayOfWeek
90:
            Dim iHour As Integer = Now.Hour
100:
            Dim iMinute As Integer = Now.Minute


110:
            ' 0 weekly, 1 daily, 2 hourly, 3 on every start; any other index matches no case and
            ' the thread ends without scanning.
            Select Case dy_ItemScanRoutineData.iIntervalIndex
                Case 0
120:
                    fkt_setstatus(dy_ItemScanRoutineData, "Check Scan interval weekly...")
130:
                    ' Each field must match exactly, so a weekly scan runs only if the thread
                    ' starts in that minute. Example: iWeekday 1, iHour 14, iMinute 30 scans only
                    ' when a thread starts on a Monday between 14:30:00 and 14:30:59.
                    If iWeekday = dy_ItemScanRoutineData.iWeekday Then
140:
                        If iHour = dy_ItemScanRoutineData.iHour Then
150:
                            If iMinute = dy_ItemScanRoutineData.iMinute Then

160:
                                fkt_setstatus(dy_ItemScanRoutineData, "Start scanning")
170:
                                Call fkt_scanproject(dy_ItemScanRoutineData)
180:
                            End If
190:
                        End If
200:
                    End If
210:
                    Call Wait(2000)
220:
                Case 1
230:
                    fkt_setstatus(dy_ItemScanRoutineData, "Check Scan interval daily...")
240:
                    If iHour = dy_ItemScanRoutineData.iHour Then
250:
                        If iMinute = dy_ItemScanRoutineData.iMinute Then

260:
                            fkt_setstatus(dy_ItemScanRoutineData, "Start scanning")
270:
                            Call fkt_scanproject(dy_ItemScanRoutineData)
280:
                        End If
290:
                    End If
300:
                    Call Wait(2000)
310:
                Case 2
320:
                    fkt_setstatus(dy_ItemScanRoutineData, "Check Scan interval hourly...")
330:
                    ' Hourly only compares the minute: iMinute 15 scans at 00:15, 01:15 and so on.
                    If iMinute = dy_ItemScanRoutineData.iMinute Then

340:
                        fkt_setstatus(dy_ItemScanRoutineData, "Start scanning")
350:
                        Call fkt_scanproject(dy_ItemScanRoutineData)
360:
                    End If
370:
                    Call Wait(2000)
380:
                Case 3
390:
                    fkt_setstatus(dy_ItemScanRoutineData, "Check Scan interval continuesly ...")
400:
                    ' Continuous mode scans on every launch, so the project is rescanned as soon
                    ' as the startup loop reaches it again.
                    Call fkt_scanproject(dy_ItemScanRoutineData)
410:
                    Call Wait(2000)
420:
            End Select
430:
            ' -1 stops fkt_ScanRoutineThreadsStop from aborting a thread that has already
            ' finished.
            dy_ItemScanRoutineData.iThreadID = -1

            sb_2.Append("- Stopped Thread for Project: >" & dy_ItemScanRoutineData.sProjectName & "<").AppendLine()
            clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, True)
460:
        Catch ex As Exception
470:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
480:
            sb_1.Append(ex.ToString).AppendLine()
490:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
500:
        End Try
510:
        ' This and the removal below sit after the Try, so they also run after an exception that
        ' was caught and logged.
        fkt_setstatus(dy_ItemScanRoutineData, "End Thread")
520:
        ' Removing the project frees its slot and lets the startup loop start it again on a later
        ' pass.
        SyncLock gl_ListScanRoutineActiveRunningCounter
            gl_ListScanRoutineActiveRunningCounter.Remove(dy_ItemScanRoutineData)
        End SyncLock


    End Sub


    ''' <summary>
    ''' Takes batches of queued files from gl_ListConvertFileStack, converts each on its own thread
    ''' with at most gl_iInstanceCounterTotal at a time, then drops finished items and sleeps 10
    ''' seconds.
    ''' </summary>
    Public Sub Sub_ThreadRunTaskStack()
10:
        Dim sb_1 As New Text.StringBuilder
20:
        Dim sb_2 As New Text.StringBuilder
40:
        sb_1.Append("mod_multiThreadRedundance.Sub_ThreadRunTaskStack").AppendLine()

        ' The outer Do only repeats after a caught error; a normal stop leaves it through Exit Do.
        Do While True


50:
            Dim i As Integer
70:
            Dim iErrorLineCheck As Integer
80:
            Try

90:
                While Not 0
100:


110:
                    Dim k As Integer
                    Dim dy_ListConvertFileStack As List(Of cls_ListConvertFileStack)

120:
                    Dim dy_ListConvertFileStackActive As cls_ListConvertFileStack
130:
                    Dim dy_iStackCount As Integer = 0

140:
                    ' Only non-empty stacks start a pass; an empty stack goes straight to the stop
                    ' check and the sleep.
                    If gl_ListConvertFileStack.Count > 0 Then
150:
                        gl_ListConvertFileStackToDelete.Clear()
160:
                        SyncLock gl_ListConvertFileStack
                            ' The pass works on a copy taken under lock, so other threads can keep
                            ' adding to the stack; files added now wait for the next pass.
                            dy_ListConvertFileStack = New List(Of cls_ListConvertFileStack)(gl_ListConvertFileStack)
                        End SyncLock

170:
                        k = 0
180:
                        gl_iInstanceCounterActive = 0
190:
                        gl_iFileActiveFinishedCount = 0
200:
                        ThreadsFileConverterActive.Clear()
210:
                        dy_iThreadFileConverterActiveID = 0
1:
                        sb_2.Clear()
                        sb_2.Append("Springe in convertierungsloop      dy_ListConvertFileStackActive.Count " & dy_ListConvertFileStack.Count.ToString & "    gl_iFileActiveFinishedCount: >" & gl_iFileActiveFinishedCount.ToString & "<").AppendLine()
                        clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, True)
240:

                        ' The pass lasts until every file in the snapshot has a converter that
                        ' ended. Example: 5 files and 2 instances start files 0 and 1, then files
                        ' 2 to 4 as slots free up, and the loop ends when the finished count
                        ' reaches 5.
                        While Not gl_iFileActiveFinishedCount = dy_ListConvertFileStack.Count

250:
                            Try
280:
                                ' A stop leaves only the pass loop; the cleanup below still runs
                                ' before the outer stop check ends the thread.
                                If dy_bThreadRunTaskStackSTOP = True Then
290:
                                    sb_1.Append("Sub_ThreadRunTaskStack STOPPED").AppendLine()
300:
                                    clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events3ConvertionFunction, EventLogEntryType.Information, True)
310:
                                    Exit While
                                Else

                                End If
330:
                                ' k stops at the last snapshot item, after which the loop only
                                ' waits for the running converters to finish.
                                If gl_iInstanceCounterActive < gl_iInstanceCounterTotal And k <= dy_ListConvertFileStack.Count - 1 Then
340:
                                    dy_ListConvertFileStackActive = New cls_ListConvertFileStack
350:
                                    dy_ListConvertFileStackActive = dy_ListConvertFileStack(k)

380:
                                    ' The slot is taken before the thread starts, so a converter
                                    ' that ends at once cannot push the active count below zero.
                                    Interlocked.Increment(gl_iInstanceCounterActive)

410:
                                    ThreadsFileConverterActive.Add(New Thread(AddressOf sub_ThreadFileConverterActiveRoutine))
420:
                                    ThreadsFileConverterActive(dy_iThreadFileConverterActiveID).Priority = ThreadPriority.Normal
430:
                                    ThreadsFileConverterActive(dy_iThreadFileConverterActiveID).Start(dy_ListConvertFileStackActive)
440:
                                    ' The item records the index of its thread in
                                    ' ThreadsFileConverterActive.
                                    dy_ListConvertFileStack(k).iThreadID = dy_iThreadFileConverterActiveID
450:
                                    dy_iThreadFileConverterActiveID = dy_iThreadFileConverterActiveID + 1
460:
                                    k = k + 1
470:
                                Else
480:
                                End If
490:
                            Catch ex As Exception
500:
                                sb_1.Append("dy_iThreadFileConverterActiveID: " & dy_iThreadFileConverterActiveID).AppendLine()
510:
                                sb_1.Append("Error line: " & Err.Erl).AppendLine()
520:
                                sb_1.Append(ex.ToString).AppendLine()
530:
                                clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
540:
                                ' A failure while starting a converter ends the pass early; the
                                ' threads already started are aborted below.
                                Exit While
                            End Try
560:

                        End While
570:
                        ' All converters are aborted first and waited for afterwards; by a normal
                        ' end of the pass they have already finished.
                        For i = 0 To ThreadsFileConverterActive.Count - 1
580:
                            ThreadsFileConverterActive(i).Abort()

590:
                        Next
600:
                        For i = 0 To ThreadsFileConverterActive.Count - 1
610:
                            ' Same wait as in the scan stop: a thread in WaitSleepJoin is polled
                            ' again, any other non-Aborted state gets one more Abort and the loop
                            ' moves on.
                            Do While Not ThreadsFileConverterActive(i).ThreadState = ThreadState.Aborted

620:
                                If ThreadsFileConverterActive(i).ThreadState = ThreadState.WaitSleepJoin Then
                                Else
630:
                                    ThreadsFileConverterActive(i).Abort()
640:
                                    Exit Do
                                End If
660:
                            Loop
670:
                        Next
680:
                        ' The counters are reset after the threads are gone, so a late Interlocked
                        ' update from a converter cannot carry into the next pass.
                        ThreadsFileConverterActive.Clear()
690:
                        k = 0
700:
                        dy_iThreadFileConverterActiveID = 0
710:
                        gl_iInstanceCounterActive = 0
720:
                        gl_iFileActiveFinishedCount = 0
730:
                        sb_2.Append("Total files in stack: " & gl_ListConvertFileStack.Count.ToString & "    file counts for removing: >" & gl_ListConvertFileStackToDelete.Count.ToString & "<").AppendLine()
                        clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, True)
750:
                        ' Converted items and those that failed too often are removed from the
                        ' live stack; everything else stays for the next pass.
                        For Each _ListConvertFileStackToDelete In gl_ListConvertFileStackToDelete
760:
                            SyncLock gl_ListConvertFileStack
                                gl_ListConvertFileStack.Remove(_ListConvertFileStackToDelete)
                            End SyncLock
770:
                        Next
780:
                        sb_2.Append("Total files in stack: " & gl_ListConvertFileStack.Count.ToString & "    after removing files").AppendLine()
                        clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events3ConvertionFunction, EventLogEntryType.Information, True)
800:
                    End If

810:
                    ' Checked once per round, so a stop also takes effect when the stack is empty.
                    If dy_bThreadRunTaskStackSTOP = True Then
820:
                        sb_1.Append("Sub_ThreadRunTaskStack STOPPED").AppendLine()
830:
                        clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events3ConvertionFunction, EventLogEntryType.Information, True)
840:
                        Exit While
                    Else

                    End If
860:
                    Thread.Sleep(10000)
870:
                End While
880:
                ' Reached only after the stop flag ended the While loop.
                Exit Do
            Catch ex As Exception
890:
                ' Error number 5 ends the thread for good; any other error is handled below and
                ' the outer Do starts the loop again.
                Select Case Err.Number
                    Case 5
900:
                        Exit Do
                    Case Else

                End Select
920:
                ' iErrorLineCheck has no initializer, so it keeps its value between passes of the
                ' Do loop and the same error number twice in a row is logged only once.
                If Not Err.Number = iErrorLineCheck Then
930:
                    sb_1.Append("Error number: " & Err.Number).AppendLine()
940:
                    sb_1.Append("Error line: " & Err.Erl).AppendLine()
950:
                    sb_1.Append(ex.ToString).AppendLine()
960:
                    clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
970:
                    iErrorLineCheck = Err.Number
980:
                End If
990:
1000:
                ' After an error the whole cycle restarts only after 30 seconds.
                Thread.Sleep(30000)
1010:
            End Try

        Loop
    End Sub

    ''' <summary>
    ''' Converts one stack item, decides whether it leaves the stack, and then reports to the task
    ''' stack through the shared counters.
    ''' </summary>
    Public Sub sub_ThreadFileConverterActiveRoutine(dy_ListConvertFileStackItem As cls_ListConvertFileStack)
10:
        Dim sb_1 As New Text.StringBuilder
20:
        Dim sb_2 As New Text.StringBuilder
30:
        sb_1.Append("mod_multithreading.sub_ThreadFileConverterActiveRoutine").AppendLine()
40:
        sb_1.Append(dy_ListConvertFileStackItem.sProjectName).AppendLine()
50:
        Dim i As Integer

        Try
60:
            sb_2.Append("Startet Thread for Project: >" & dy_ListConvertFileStackItem.sProjectName & "<    file: >" & dy_ListConvertFileStackItem.sFilename & "<").AppendLine()
            clsLog.Eventlog(sb_2, cls_LogEvents.EventFunction.Events3ConvertionFunction, EventLogEntryType.Information, True)

200:

            ' A result above 0 counts as an error; 0 or less counts as converted.
            i = fkt_StartSoftwareForConverting(dy_ListConvertFileStackItem)
210:
            If i > 0 Then
                ' error
220:
                ' iErrorCount counts failures of this item across passes; while it is 5 or less
                ' the item stays in the stack and is tried again in the next pass.
                dy_ListConvertFileStackItem.iErrorCount += 1
230:
                ' The item is dropped once the count goes above 5, which is its sixth failure when
                ' counting from 0.
                If dy_ListConvertFileStackItem.iErrorCount > 5 Then
240:
                    SyncLock gl_ListConvertFileStackToDelete
                        gl_ListConvertFileStackToDelete.Add(dy_ListConvertFileStackItem)
                    End SyncLock
260:
                Else

                End If
270:
            Else

280:
                ' A converted item is queued for removal under lock because several converters add
                ' to this list at once.
                SyncLock gl_ListConvertFileStackToDelete
                    gl_ListConvertFileStackToDelete.Add(dy_ListConvertFileStackItem)
                End SyncLock
320:

            End If
380:
        Catch ex As Exception
390:
            sb_1.Append("Error line: " & Err.Erl).AppendLine()
400:
            sb_1.Append(ex.ToString).AppendLine()
410:
            clsLog.Eventlog(sb_1, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
420:
        End Try
        ' The counters are updated outside the Try, so they change even when the conversion threw;
        ' without that the task stack would wait for this item forever.
        Thread.Sleep(1000)
        ' Raising the finished count lets the pass end once it equals the snapshot size; lowering
        ' the active count frees a slot for the next file.
        Interlocked.Increment(gl_iFileActiveFinishedCount)
        Interlocked.Decrement(gl_iInstanceCounterActive)

    End Sub
End Module
