''' <summary>
''' Runs an external program and polls until it exits or until a caller flags it as terminated, then
''' appends a timing line to an optional log file. ShellAndWait and ShellAndWaitTerminate share
''' state only through the udtShellAndWait variable that the caller passes ByRef to both: the
''' running flag, the terminated flag and the Process object. Both log writers first pass through
''' KillLogFileIfTooBig, which may delete the log, and then append with classic FileOpen and Print
''' file numbers.
''' </summary>
Module modShellAndWait

   ''' <summary>
   ''' Log size limit used when lMaxSize is 0, which is 102,400 bytes as measured by LOF.
   ''' </summary>
   Private Const mclMaxDefault As Integer = 100 * 1024 'Default to 100 K
   Private Const mclMillisecondsDefault As Integer = 1000
   Private Const INFINITE As Long = -1

   Public Function ShellAndWait(ByRef tShellAndWait As udtShellAndWait) As Boolean

      'Address of the app to run
      'Optional arguments

      tShellAndWait.dStart = Now
      tShellAndWait.bTerminated = False

      Dim bWaiting As Boolean
      Dim lMilliseconds As Integer = tShellAndWait.lMilliseconds

      ' The poll interval sets how soon a terminate request is seen. Zero or a negative value
      ' falls back to 1000 ms, and bNoTerminate replaces either with -1, so WaitForExit blocks
      ' until the program exits and the terminated flag is not looked at while it runs.
      If lMilliseconds <= 0 Then
         lMilliseconds = mclMillisecondsDefault
      End If
      If tShellAndWait.bNoTerminate Then
         lMilliseconds = INFINITE
      End If
      ' Written back so the caller sees the interval actually used.
      tShellAndWait.lMilliseconds = lMilliseconds

      ' ShellAndWaitTerminate acts only while this is True. If Start throws, the exception leaves
      ' the function with this still True.
      tShellAndWait.bShellAndWaitRunning = True

      'Run the application
      tShellAndWait.tProcess.pProcess = New Process
      With tShellAndWait.tProcess.pProcess
         .EnableRaisingEvents = True
         .StartInfo.FileName = tShellAndWait.sCommand
         If Not String.IsNullOrEmpty(tShellAndWait.sArguments) Then
            .StartInfo.Arguments = tShellAndWait.sArguments
         End If
         .Start()
         bWaiting = True
         Do While bWaiting
            'We spend our whole life in this loop, until the parent terminate us
            If tShellAndWait.bTerminated Then
               bWaiting = False
               Exit Do
            End If
            If .HasExited Then
               bWaiting = False
               Exit Do
            End If
            ' Waits up to lMilliseconds or until the program exits, and the loop then rechecks
            ' both conditions. With the 1000 ms default, a terminate flag set by another caller on
            ' the same variable is seen within about a second.
            .WaitForExit(lMilliseconds)
         Loop
      End With

      tShellAndWait.bShellAndWaitRunning = False
      WriteLogFile(tShellAndWait)

      Return True

   End Function

   Public Function ShellAndWaitTerminate(ByRef tShellAndWait As udtShellAndWait) As Boolean

      Dim sError As String

      Try

         ' When nothing is running, no Return executes, so the function yields False.
         If tShellAndWait.bShellAndWaitRunning Then
            ' CloseMainWindow only asks the program to close, and does nothing for a program
            ' without a main window. ShellAndWait stops waiting because of the flag, not because
            ' the program has exited.
            tShellAndWait.tProcess.pProcess.CloseMainWindow()
            'Now exit so that the ShellAndWait Function Terminates .
            tShellAndWait.bTerminated = True
            tShellAndWait.dTerminated = Now

            WriteLogFileTerminated(tShellAndWait)

            Return True
         End If

      Catch

         ' A Forced Termination

         sError = "Forced termination in function ShellAndWaitTerminate. " & Err.Number & ", " & Err.Description
         ' The error text replaces sCommand, so WriteLogFile records it in the command column of
         ' its usual start, finish and duration line.
         tShellAndWait.sCommand = sError
         tShellAndWait.bTerminated = True
         tShellAndWait.dTerminated = Now

         WriteLogFile(tShellAndWait)

      End Try

   End Function


   Private Function WriteLogFile(ByRef tShellAndWait As udtShellAndWait) As Boolean

      On Error GoTo Bye

      tShellAndWait.dFinish = Now

      ' Subtracting OA dates gives elapsed days as a Date after day zero. For example, 10:00:00 to
      ' 10:01:30 is about 0.00104 days and prints as 00:01:30. A 25-hour run prints 01:00:00
      ' because HH drops whole days.
      tShellAndWait.dDiff = DateTime.FromOADate(tShellAndWait.dFinish.ToOADate - tShellAndWait.dStart.ToOADate)
      ' Counts whole seconds crossed, which is 90 in the same example.
      tShellAndWait.lSeconds = DateDiff(DateInterval.Second, tShellAndWait.dStart, tShellAndWait.dFinish)

      Dim iFile As Integer

      If tShellAndWait.bLogFile Then

         KillLogFileIfTooBig(tShellAndWait)

         iFile = FreeFile()
         FileOpen(iFile, tShellAndWait.sLogFile, OpenMode.Append)
         Print(iFile, Format(tShellAndWait.dStart, "general date") & ", ")
         Print(iFile, Format(tShellAndWait.dFinish, "general date") & ", ")
         Print(iFile, Format(tShellAndWait.dDiff, "HH:mm:ss") & ", ")
         PrintLine(iFile, tShellAndWait.sCommand)
         FileClose(iFile)

         Return True

      End If

' A successful write returns before this label. With logging off, execution arrives here with
' iFile 0, so nothing is closed and the result is False.
Bye:
      ' A failed Print leaves the file open, and closing it fails the same way but frees the handle.
      ' FileClose(0) would close every file.
      On Error GoTo -1
      On Error Resume Next
      If iFile > 0 Then FileClose(iFile)
   End Function

   Private Function WriteLogFileTerminated(ByRef tShellAndWait As udtShellAndWait) As Boolean

      ' We've been terminated

      On Error GoTo Bye

      ' How long is the date in the General Date format
      Dim lLen As Integer = Len(Format(Now, "general date")) + 2

      Dim iFile As Integer

      If tShellAndWait.bLogFile Then

         KillLogFileIfTooBig(tShellAndWait)

         iFile = FreeFile()
         FileOpen(iFile, tShellAndWait.sLogFile, OpenMode.Append)
         Print(iFile, Format(tShellAndWait.dTerminated, "general date"))
         PrintLine(iFile, ", Forced Termination")
         FileClose(iFile)

         Return True

      End If

Bye:
      ' As in WriteLogFile.
      On Error GoTo -1
      On Error Resume Next
      If iFile > 0 Then FileClose(iFile)
   End Function
   Private Function KillLogFileIfTooBig(ByRef tShellAndWait As udtShellAndWait) As Boolean

      Dim iFile As Integer
      Dim lLen As Long
      Dim lMaxLen As Long

      If tShellAndWait.bLogFile Then
         ' A size above the limit deletes the whole log. For example, 150,000 bytes against the
         ' 102,400 default is deleted, and the next Append starts a fresh file.
         If tShellAndWait.lMaxSize = 0 Then
            lMaxLen = mclMaxDefault
         Else
            lMaxLen = tShellAndWait.lMaxSize
         End If
         On Error GoTo ErrorHandler

         iFile = FreeFile()
         FileOpen(iFile, tShellAndWait.sLogFile, OpenMode.Input)
         lLen = LOF(iFile)
         FileClose(iFile)

         If lLen > lMaxLen Then
            Kill(tShellAndWait.sLogFile)
            Return True
         End If
      End If

' Also reached without an error when the file is within the limit, so the result is False unless
' the log was deleted.
ErrorHandler:
      ' File doesn't exist
      ' File iFile might not have been closed if the open failed
      FileClose(iFile)
      Return False

   End Function

   Public Structure PROCESS_INFORMATION
      Public pProcess As Process
   End Structure

   Private Structure STARTUPINFO
      Private iDummy As Integer
   End Structure

   ''' <summary>
   ''' The caller fills sCommand, sArguments, bNoTerminate, lMilliseconds, bLogFile, sLogFile and
   ''' lMaxSize. ShellAndWait and the log writers fill the dates, lSeconds, the running and
   ''' terminated flags and the Process.
   ''' </summary>
   Public Structure udtShellAndWait
      Public sCommand As String
      Public sArguments As String
      Public bShellAndWaitRunning As Boolean
      Public bNoTerminate As Boolean
      Public lMilliseconds As Integer
      Public bLogFile As Boolean
      Public sLogFile As String
      Public lMaxSize As Integer
      Public dStart As Date
      Public dFinish As Date
      Public dDiff As Date
      Public lSeconds As Long
      Public bTerminated As Boolean
      Public dTerminated As Date
      Public tProcess As PROCESS_INFORMATION
      Private tStart As STARTUPINFO
   End Structure
End Module
