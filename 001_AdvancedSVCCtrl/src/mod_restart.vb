Imports System.Timers
Imports System.Text

Module mod_restart
    ''' <summary>
    ''' The first interval of 20 s covers the stop phase. The restart raises it to 30 s for the
    ''' start phase.
    ''' </summary>
    Private WithEvents tm_restarttime As New System.Timers.Timer With {.Interval = 20000, .AutoReset = True}

    ''' <summary>
    ''' Set on the timer thread and read by the restart loops. It stays True until the restart
    ''' clears it after each phase.
    ''' </summary>
    Private dy_bTimerElapsed As Boolean = False

    ''' <summary>
    ''' Stops the service, then starts it again on sHostName. Returns 1 when done and 0 after
    ''' logging an exception. If StopService still fails after 20 seconds, every further failed
    ''' attempt kills the process by name, service name plus ".exe". It waits 5 seconds, starts with
    ''' a fresh controller and allows 30 seconds for the start.
    ''' </summary>
    Public Function fkt_RestartService(ByVal sHostName As String) As Integer
10:     Dim dy_sFlowMessage As New StringBuilder

20:     dy_sFlowMessage.Append("mod_restart.fkt_RestartService").AppendLine()
30:     dy_sFlowMessage.Append(mod_function.gl_sServiceName).AppendLine()

40:     Dim dy_cCheck As ClsServiceCheck

50:     Try
60:         'Stop
            'trenn den neuen Prozess wenn die TimerControl beim Stop hängenbleibt
            'dann können wir den Process wirklich kill! .... Danach darf aber der Control Service nicht wieder gestartet werden! (den starten wir auch!!!! Sonst ist der Kreis nicht geschlossen)

70:         dy_cCheck = New ClsServiceCheck(sHostName)

            mod_globalvariable.clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Information, True)

            '1. Timer Start
80:         tm_restarttime.Enabled = True

90:         Do Until dy_cCheck.StopService(mod_function.gl_sServiceName) = True
                'Absicherung falls Issue Stop hängt
100:            If dy_bTimerElapsed = True Then
                    'Clt Service kill!
110:                Dim dy_sCommand As String = "taskkill /f /im " & gl_sServiceName & ".exe"
                    Dim dy_sFile As String = "wmic"
                    ' Quotes are removed so the name cannot end the name='...' literal of the wmic
                    ' query early.
                    Dim dy_sSafeServiceName As String = Replace(Replace(gl_sServiceName, "'", ""), """", "")

                    'Korrekt Version für Workstation
                    dy_sCommand = "process where name='" & dy_sSafeServiceName & ".exe' delete"

120:                mod_globalvariable.dy_sErrorMessage = "KILL Service... " & vbNewLine & gl_sPathApplication & vbNewLine & dy_sCommand
130:                clsLog.Eventlog("fkt_RestartService", mod_globalvariable.dy_sErrorMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Warning, True)

140:                'Shell de Adapter Program!!!
150:                mod_globalvariable.mtShellAndWait.bNoTerminate = False
160:                mod_globalvariable.mtShellAndWait.bLogFile = False
170:                mod_globalvariable.mtShellAndWait.sCommand = dy_sFile
180:                mod_globalvariable.mtShellAndWait.sArguments = dy_sCommand
190:
200:                modShellAndWait.ShellAndWait(mod_globalvariable.mtShellAndWait)
210:
                End If
220:
            Loop

            '2. Timer Stop
            SyncLock tm_restarttime
230:            tm_restarttime.Enabled = False
240:            dy_bTimerElapsed = False
            End SyncLock
250:        dy_cCheck = Nothing

260:        Wait(5000)
270:        dy_cCheck = New ClsServiceCheck(sHostName)

            '3. Timer Start
280:        tm_restarttime.Interval = 30000  '30Sekunden
290:        tm_restarttime.Enabled = True

            ''''Now wait for the Service Started!
            dy_cCheck.StartService(mod_function.gl_sServiceName)
300:        Do While dy_cCheck.GetServiceState(mod_function.gl_sServiceName) <> ServiceProcess.ServiceControllerStatus.Running
310:            If dy_bTimerElapsed = True Then
                    ' Once the 30-second window passes, the start is sent one more time and the
                    ' wait ends.
                    dy_cCheck.StartService(mod_function.gl_sServiceName)
320:                Exit Do
                End If
340:
            Loop
            '4. Timer Stop
            SyncLock tm_restarttime
350:            tm_restarttime.Enabled = False
360:            dy_bTimerElapsed = False
            End SyncLock
370:        dy_cCheck = Nothing

380:        Return 1
        Catch ex As Exception
400:        dy_sFlowMessage.Append("Error line: " & Err.Erl()).AppendLine()
410:        dy_sFlowMessage.Append(ex.ToString).AppendLine()
420:        mod_globalvariable.clsLog.Eventlog(dy_sFlowMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
430:        Return 0
        End Try
    End Function

    Private Sub tm_restarttime_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tm_restarttime.Elapsed
        ' Turning the timer off and on restarts the countdown, so the next Elapsed comes a full
        ' interval later. An Elapsed still under way when the restart turns the timer off sets
        ' nothing, so the flag cleared for the next phase stays clear.
        SyncLock tm_restarttime
            If Not tm_restarttime.Enabled Then Exit Sub
            tm_restarttime.Enabled = False
            dy_bTimerElapsed = True
            tm_restarttime.Enabled = True
        End SyncLock

    End Sub

End Module
