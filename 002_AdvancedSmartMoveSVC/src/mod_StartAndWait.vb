''' <summary>
''' Starts an external program or document and, when a timeout is given, waits for it and returns
''' its exit code. The first overload builds a new Process from a file name and arguments and stores
''' it in dy_oExterneAnwendung. The second overload starts a Process the caller has already
''' configured. Both turn on shell execution for any file whose extension is not exe, so documents
''' open through their associated program. On timeout they ask the main window to close and kill the
''' process if that fails, then pause; if it is still running they ask wmic to delete processes with
''' the same file name, and the result is 1. With no positive timeout the call returns right after
''' starting, and any exception is logged and returns 1.
''' </summary>
Module mod_StartAndWait

    ''' <summary>
    ''' The process of the latest call of the first overload. Each call starts its own, so
    ''' converters running side by side do not report each other's exit.
    ''' </summary>
    Public dy_oExterneAnwendung As New Process


    ''' <summary>mod_StartAndWait.fkt_startandwait</summary>
    ''' <param name="iWaitforExitMSec">in Millisekunden bis Timeout</param>
    ''' <returns>1 = Fehler, 0 = ok</returns>
    Public Function fkt_startandwait(sFilename As String, Optional ByVal sArguments As String = "", Optional iWaitforExitMSec As Integer = 0) As Integer
10:     Dim sb As New System.Text.StringBuilder
20:     sb.Append("mod_StartAndWait.fkt_startandwait").AppendLine()
30:     sb.Append(sFilename).AppendLine()
40:
50:     Try
            ' A fresh Process is made on every call, and the module field only points at it, so an
            ' earlier call's process is never reused.
            Dim dy_oProcess As New Process
            dy_oExterneAnwendung = dy_oProcess
            ' Without a positive timeout the result stays the Integer default 0. After a timeout
            ' it is 1 whatever happened to the process, so a program that exits with code 1 looks
            ' the same as a timeout.
            With dy_oProcess
60:             .StartInfo.FileName = sFilename
70:             .StartInfo.Arguments = sArguments
80:             If clsFU.GetFileExtension(sFilename) <> "exe" Then
90:                 .StartInfo.UseShellExecute = True
100:
                End If

110:            .Start()
120:            If iWaitforExitMSec > 0 Then
130:                If .WaitForExit(iWaitforExitMSec) = True Then
140:                    fkt_startandwait = .ExitCode
150:
                    Else
                        'Timeout application is hanging
160:                    If .HasExited = False Then
170:                        If .CloseMainWindow = False Then
180:                            .Kill()
190:
                            End If
200:
                        End If

210:                    Wait(2000)

220:                    If .HasExited = False Then

230:                        Dim oListStart As New Process

240:                        With oListStart
250:                            Dim sTaskName As String = "wmic"
                                Dim sOptions As String
                                ' The WQL filter wraps this name in single quotes, so backslashes
                                ' and quotes are escaped to keep a name such as a'b.exe as one
                                ' literal, giving name='a\'b.exe'.
                                Dim sProcessName As String = clsFU.GetFileNameOnly(sFilename, True)

260:                            sOptions = "process where name='" & sProcessName.Replace("\", "\\").Replace("'", "\'") & "' delete"
270:                            .StartInfo.FileName = sTaskName
280:                            .StartInfo.Arguments = sOptions
290:                            .Start()
300:                            .Dispose()
                            End With

                        End If
310:                    fkt_startandwait = 1
320:
                    End If
330:
                End If

            End With
340:
        Catch ex As Exception
350:        sb.Append("Error line: " & Err.Erl).AppendLine()
360:        sb.Append(ex.ToString).AppendLine()
370:        clsLog.Eventlog(sb, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
380:        fkt_startandwait = 1
390:
        End Try
400:
    End Function


    ''' <summary>
    ''' The parameter shadows the module field of the same name, so this overload neither reads nor
    ''' sets dy_oExterneAnwendung; the caller passes a Process whose StartInfo.FileName is already
    ''' set.
    ''' </summary>
    Public Function fkt_startandwait(dy_oExterneAnwendung As Process, Optional iWaitforExitMSec As Integer = 0) As Integer
10:     Dim sb As New System.Text.StringBuilder
20:     sb.Append("mod_StartAndWait.fkt_startandwait (Version2)").AppendLine()
30:     sb.Append(dy_oExterneAnwendung.StartInfo.FileName).AppendLine()
40:     sb.Append(dy_oExterneAnwendung.StartInfo.Arguments).AppendLine()
50:
60:     Try
            With dy_oExterneAnwendung
70:             If clsFU.GetFileExtension(dy_oExterneAnwendung.StartInfo.FileName) <> "exe" Then
80:                 dy_oExterneAnwendung.StartInfo.UseShellExecute = True
90:
                End If

100:            dy_oExterneAnwendung.Start()
110:            If iWaitforExitMSec > 0 Then
120:                If dy_oExterneAnwendung.WaitForExit(iWaitforExitMSec) = True Then
130:                    fkt_startandwait = dy_oExterneAnwendung.ExitCode
140:
                    Else
                        'Timeout application is hanging
150:                    If dy_oExterneAnwendung.HasExited = False Then
160:                        If dy_oExterneAnwendung.CloseMainWindow = False Then
170:                            dy_oExterneAnwendung.Kill()
180:
                            End If
190:
                        End If

200:                    Wait(2000)

210:                    If dy_oExterneAnwendung.HasExited = False Then

220:                        Dim oListStart As New Process

230:                        With oListStart
240:                            Dim sTaskName As String = "wmic"
250:                            Dim sOptions As String
                                ' The wmic fallback is started and disposed without waiting for
                                ' it, so the method returns 1 before that deletion has necessarily
                                ' finished.
                                Dim sProcessName As String = clsFU.GetFileNameOnly(dy_oExterneAnwendung.StartInfo.FileName, True)

260:                            sOptions = "process where name='" & sProcessName.Replace("\", "\\").Replace("'", "\'") & "' delete"
270:                            .StartInfo.FileName = sTaskName
280:                            .StartInfo.Arguments = sOptions
290:                            .Start()
300:                            .Dispose()
                            End With

                        End If
310:                    fkt_startandwait = 1
320:
                    End If
330:
                End If

            End With
340:
        Catch ex As Exception
350:        sb.Append("Error line: " & Err.Erl).AppendLine()
360:        sb.Append(ex.ToString).AppendLine()
370:        clsLog.Eventlog(sb, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
380:        fkt_startandwait = 1
390:
        End Try
400:
    End Function


End Module
