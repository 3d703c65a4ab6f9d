''' <summary>
''' Mirrors a source directory tree into a destination tree. The string overload checks that both
''' directories exist, logging and returning if either is missing, then hands them to the
''' DirectoryInfo overload. That overload copies new or out-of-date files and recurses into each
''' subdirectory. When bCopySync is set, it also deletes destination entries that have no source
''' counterpart, using delTree for whole directories. Each copy, delete and failure is logged
''' through clsLog.Eventlog, with the latest text left in dy_Message, and an error on one file is
''' caught so the rest of the tree is still processed.
''' </summary>
Module mod_Sync
    ''' <summary>
    ''' The difference is destination write time minus source write time, in seconds. With the
    ''' source at t and the destination at t+2 s the value is 2 and nothing is copied, while t-1 s
    ''' gives -1 and t+20 s gives 20, and both of those copy.
    ''' </summary>
    Const NB_SECOND_SLACK As Integer = 15    ' notwendig weil Datei-Zeitstempel nur alle 2 sekunden geschrieben werden.

    ''' <summary>mod_Sync.fkt_Pathexist</summary>
    ''' <returns>Ergebnis als true/false</returns>
    Public Function fkt_Pathexist(src As String) As Boolean
10:     Dim dy_sErrorMessage As String

20:     Try

30:         Dim dirSrc As New IO.DirectoryInfo(src)

40:         fkt_Pathexist = dirSrc.Exists

        Catch ex As Exception
60:         dy_sErrorMessage = ""
70:         dy_sErrorMessage &= vbCrLf & "Error line: " & Err.Erl
90:         fkt_Pathexist = False

        End Try

    End Function


    ''' <summary>
    ''' Shared by every call, including recursive ones, and overwritten before each log entry, so it
    ''' holds whichever message was set last.
    ''' </summary>
    Public dy_Message As String

    ''' <summary> Synchronize subdirectories recursive </summary>
    Public Sub sync(src As String _
                    , dst As String _
                    , Optional bCopySync As Boolean = True _
                    , Optional bOnlyIfDifDate As Boolean = True)
10:     Dim dy_sErrorMessage As String

20:     Try

30:         Dim dirSrc As New IO.DirectoryInfo(src)

40:         Dim dirDst As New IO.DirectoryInfo(dst)

50:         If Not dirSrc.Exists Then
60:             dy_Message = "Source directory does not exist:" & dirSrc.ToString
70:             clsLog.Eventlog(" [sync of mod_Sync]" & vbCrLf _
                                & dy_Message, Events.Event0Ok.ok, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
80:
            ElseIf Not dirDst.Exists Then
90:             dy_Message = "Destination directory does not exist:" & dirDst.ToString
100:            clsLog.Eventlog(" [sync of mod_Sync]" & vbCrLf _
                                & dy_Message, Events.Event1Failure.nok, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
110:
            Else
120:            sync(dirSrc, dirDst, bCopySync, bOnlyIfDifDate)
130:
            End If
140:
        Catch ex As Exception
150:        dy_sErrorMessage = ""
160:        dy_sErrorMessage &= vbCrLf & "Error line: " & Err.Erl
170:        clsLog.Eventlog("sync of mod_Sync" _
                            & vbCrLf & dy_sErrorMessage _
                            & vbCrLf & ex.ToString, Events.Event0Ok.ok, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
180:
        End Try

    End Sub


    ''' <summary> Synchronize subdirectories recursive </summary>
    ''' <remarks>    Neuere Version </remarks>
    Public Sub sync(srcDir As IO.DirectoryInfo _
                    , dstdir As IO.DirectoryInfo _
                    , Optional bCopySync As Boolean = True _
                    , Optional bOnlyIfDifDate As Boolean = True)

10:     Dim dy_sDirname As String = dstdir.FullName
        ' Both listings are taken once, before any copy or delete, so changes made during this
        ' call do not appear in them.
        Dim arrDirSrc(), arrDirDst() As IO.FileSystemInfo
        ' Maps each destination entry name to its entry. Matched names are removed while walking
        ' the source, so what remains at the end are entries found only in the destination, which
        ' are the ones deleted when bCopySync is set.
        Dim hsDirDst As IDictionary
        ' Reset for every source file; it guards the use of dirDst, which otherwise still holds an
        ' entry left over from an earlier loop pass.
        Dim bFileDoesExist As Boolean           '1.18 file exist
        ' Forced to True when bOnlyIfDifDate is False, so every file is then copied regardless of
        ' timestamps.
        Dim bCopy As Boolean            '1.18 file must copy
        ' Declared at method scope so the entry found in the lookup is still available when the
        ' copy step clears its read-only flag.
        Dim dirDst As IO.FileSystemInfo

20:     Console.WriteLine("[" & dy_sDirname & "]")
30:     If Not dstdir.Exists Then
40:         dstdir.Create()
50:
        End If

60:     arrDirSrc = srcDir.GetFileSystemInfos
70:     arrDirDst = dstdir.GetFileSystemInfos
80:     hsDirDst = New Specialized.HybridDictionary
90:     For Each dirDst In arrDirDst
100:        hsDirDst.Item(dirDst.Name) = dirDst
110:
        Next

120:    For Each dirSrc As IO.FileSystemInfo In arrDirSrc
130:        If TypeOf dirSrc Is IO.FileInfo Then
140:            bFileDoesExist = False
150:            bCopy = False
160:
                'zweite Version:   nur unterschiedliche datei, falls Datum erst nach 2 sekunden unterschied auftritt.
170:            If hsDirDst.Contains(dirSrc.Name) Then
180:                bFileDoesExist = True
190:                dirDst = DirectCast(hsDirDst.Item(dirSrc.Name), IO.FileSystemInfo)
200:                Dim vergleich As Double = dirDst.LastWriteTimeUtc.Subtract(dirSrc.LastWriteTimeUtc).TotalSeconds
210:                If (vergleich < 0) Or (vergleich > NB_SECOND_SLACK) Then
220:                    bCopy = True
230:
                    End If
240:                hsDirDst.Remove(dirSrc.Name)
250:
                End If

260:            bCopy = IIf(bOnlyIfDifDate = False, True, bCopy)
270:            If Not bFileDoesExist Or bCopy Then
280:                Try
290:                    dy_Message = "copy " & dirSrc.Name
300:                    clsLog.Eventlog(" [srcDir:" & srcDir.ToString & "]" & vbCrLf _
                                        & dy_Message, Events.Event1Failure.nok, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, False)

310:                    If bFileDoesExist AndAlso (dirDst.Attributes And IO.FileAttributes.ReadOnly) Then
320:                        dirDst.Attributes = dirDst.Attributes And (Not IO.FileAttributes.ReadOnly)
330:
                        End If
340:                    DirectCast(dirSrc, IO.FileInfo).CopyTo(dy_sDirname & "\" & dirSrc.Name, True)
350:
                    Catch ex As Exception
360:                    dy_Message = ">> Error [copy]: " & ex.Message
370:                    clsLog.Eventlog(" [srcDir:" & srcDir.ToString & "]" & vbCrLf _
                                        & dy_Message, Events.Event1Failure.nok, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
380:
                    End Try
390:
                Else
400:
                End If    '1.17 bCopy
410:
            ElseIf TypeOf dirSrc Is IO.DirectoryInfo Then
420:            sync(DirectCast(dirSrc, IO.DirectoryInfo) _
                     , New IO.DirectoryInfo(dy_sDirname & "\" & dirSrc.Name) _
                     , bCopySync _
                     , bOnlyIfDifDate)
430:            hsDirDst.Remove(dirSrc.Name)
440:
            End If
450:
        Next

460:    If bCopySync Then
470:        For Each entrie As DictionaryEntry In hsDirDst
480:            If TypeOf entrie.Value Is IO.FileInfo Then
490:                Dim dirDstFile As IO.FileInfo = DirectCast(entrie.Value, IO.FileInfo)
500:                Try
510:                    dy_Message = "delete " & dirDstFile.Name
520:                    clsLog.Eventlog(" [srcDir:" & srcDir.ToString & "]" & vbCrLf _
                                        & dy_Message, Events.Event1Failure.nok, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, False)
530:                    If (dirDstFile.Attributes And IO.FileAttributes.ReadOnly) Then
540:                        dirDstFile.Attributes = dirDstFile.Attributes And (Not IO.FileAttributes.ReadOnly)
550:
                        End If
560:                    dirDstFile.Delete()
570:
                    Catch ex As Exception
580:                    dy_Message = ">> Error [delete]: " & ex.Message
590:                    clsLog.Eventlog(" [srcDir:" & srcDir.ToString & "]" & vbCrLf _
                                        & dy_Message, Events.Event1Failure.nok, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
600:
                    End Try
610:
                ElseIf TypeOf entrie.Value Is IO.DirectoryInfo Then
620:                Dim dirDstDir As IO.DirectoryInfo = DirectCast(entrie.Value, IO.DirectoryInfo)
630:                If dirDstDir.Exists Then
640:                    delTree(dirDstDir)
650:
                    End If
660:
                End If
670:
            Next
680:
        End If
    End Sub

    ''' <summary>
    ''' Deletes a directory depth first: its files, then its subdirectories through recursion, then
    ''' the directory itself once empty. A file that cannot be deleted is reported on the console
    ''' and skipped. The final non-recursive Delete then fails because the directory is not empty,
    ''' and that error is caught and reported too, so the caller continues.
    ''' </summary>
    Private Sub delTree(dstDir As IO.DirectoryInfo)
        Dim arrDirDst() As IO.FileSystemInfo
        Try
            arrDirDst = dstDir.GetFileSystemInfos()
            For Each dirDst As IO.FileSystemInfo In arrDirDst
                If TypeOf dirDst Is IO.FileInfo Then
                    Try
                        Console.WriteLine("delete " & dirDst.Name)
                        DirectCast(dirDst, IO.FileInfo).Delete()
                    Catch ex As Exception
                        Console.WriteLine(">> Error " & ex.Message)
                    End Try
                ElseIf TypeOf dirDst Is IO.DirectoryInfo Then
                    ' An error inside the subdirectory is caught within that call, so this loop
                    ' carries on with the remaining entries.
                    delTree(DirectCast(dirDst, IO.DirectoryInfo))
                End If
            Next
            Console.WriteLine("delete [" & dstDir.Name & "]")
            ' Reached only if listing and recursion did not throw; a directory that still has
            ' content makes this Delete raise, which is caught below.
            dstDir.Delete()
        Catch ex As Exception
            Console.WriteLine(">> Error " & ex.Message)
        End Try
    End Sub

End Module
