''' <summary>
''' Loads the project schedules from the INI file into gl_ListScanRoutineData, checks them against
''' the clock, and queues matching source files into the shared gl_ListConvertFileStack as command
''' lines for AdvancedSmartMove.exe. fkt_scanloadSettings has to run with bInit (or with
''' savetogglesvc set to "1") before fkt_interval finds any project to scan; fkt_interval then calls
''' fkt_scanproject synchronously for each due project. fkt_StartSoftwareForConverting runs one
''' queued item at a time and enables tm_terminatetime while it waits, and the timer's handler kills
''' the converter if the wait runs too long. All of these share gl_iErrorCounter: each method raises
''' it on failure and checks it against gl_iErrorCounterMAX, and reaching the limit leads
''' fkt_scanloadSettings to try a service restart. The module-level dy_sErrorMessage text is also
''' shared, so the value one method logs may have been set by another.
''' </summary>
Module mod_scanroutine

    ''' <summary>
    ''' Watchdog for the converter process, enabled only while fkt_StartSoftwareForConverting waits.
    ''' It starts at 900000 ms and takes TerminationTimeServiceMIN minutes whenever the projects are
    ''' reloaded.
    ''' </summary>
    Private WithEvents tm_terminatetime As New Timers.Timer With {.Interval = 900000, .AutoReset = True} '15min

    ''' <summary>
    ''' Names of the projects marked active in the INI "Projects" section, rebuilt on every reload
    ''' and used as the section names for the per-project settings.
    ''' </summary>
    Public gl_aProjectList As New List(Of String)
    Public gl_aProjectData As New List(Of String)

    ''' <summary>
    ''' Day of week, hour and minute of the last fkt_interval pass, written at the end of each pass
    ''' that does not throw.
    ''' </summary>
    Public gl_iDayPrev As Integer
    Public gl_iHourPrev As Integer
    Public gl_iMinutePrev As Integer

    ''' <summary>
    ''' Two separate structures, so that the wmic kill launched by the timer handler does not
    ''' overwrite the settings of the converter run it is terminating.
    ''' </summary>
    Dim mtShellAndWait As udtShellAndWait
    Dim mtShellAndWaitTerminate As udtShellAndWait

    Dim dy_oldsProjectName As String

    ''' <summary>
    ''' Returns 0 when an exception is caught, 1 by default (also when the INI file is missing), 2
    ''' when the global savetogglesvc is "1", and 3 when the reloaded schedule differs from the
    ''' previous one. The project list is reread only when bInit is set or the toggle is "1"; the
    ''' other settings are read on every call.
    ''' </summary>
    Public Function fkt_scanloadSettings(Optional ByVal bInit As Boolean = False) As Integer

        Dim dy_iReturnValue As Integer

        Dim dy_sSection As String

        Dim dy_sProjectName As String
        Dim dy_iProjectActive As Integer

        Dim dy_aSection() As String

        Dim dy_sSavetoggleSvc As String
        Dim dy_sLine As String

10:
        Dim dy_sInfo As New Text.StringBuilder
20:
        dy_sInfo.Append("mod_scanroutine.fkt_scanloadSettings").AppendLine()
30:
        Dim dy_sLog As New Text.StringBuilder
40:
        dy_sLog.Append("mod_scanroutine.fkt_scanloadSettings").AppendLine()
50:
60:
        Try

70:
            Dim dy_ListSectionEntrys As New System.Collections.Generic.List(Of String)
80:
90:
100:
110:
120:
130:
            ' Default result when nothing was reloaded or nothing changed; later steps raise it to
            ' 2 or 3.
            dy_iReturnValue = 1
140:
150:
            Dim dy_sLastRunHourListItem As String = ""
160:
            ' Without the INI file nothing is read, the event is logged and the call returns 1.
            If clsFU.FileExists(gl_sIniFile) = True Then

                'ist installation Progrramm started as Administrator, only in that case it will work.
170:
                ' The limit here is the one loaded by an earlier call, because gl_iErrorCounterMAX
                ' is reread from the INI only further down.
                If gl_iErrorCounter < gl_iErrorCounterMAX Then
                Else
180:
                    If clsFU.isAdministrator Then
190:
                        ' Arguments for AdvancedSVCCtrl.exe, which gets /RESTART and the quoted
                        ' service name; launching it and resetting the counter happen only when
                        ' running as administrator.
                        Dim dy_sParameter As Object = " /RESTART "
200:
                        dy_sParameter &= " /SERVICENAME:" & """" & gl_sServiceName & """"
210:
                        dy_sErrorMessage = "Restart Service... " & vbNewLine &
                                    "gl_iErrorCounter: " & gl_iErrorCounter.ToString() & vbNewLine &
                                    gl_sPathApplication & vbNewLine &
                                    dy_sParameter
220:
                        clsLog.Eventlog("fkt_scanloadSettings" & vbNewLine & dy_sErrorMessage,
                                0,
                                cls_LogEvents.EventFunction.Events2ScanFunction,
                                EventLogEntryType.Information, False)
230:
                        With mtShellAndWait
240:
                            .bNoTerminate = False
250:
                            .bLogFile = False
260:
                            .sCommand = gl_sPathApplication & "\AdvancedSVCCtrl.exe"
270:
                            .sArguments = dy_sParameter
280:
                        End With
290:
                        ' bNoTerminate is False for this launch, unlike the converter launch, so
                        ' no time limit is configured for the restart helper.
                        ShellAndWait(mtShellAndWait)
300:
                        ' Cleared right after the launch, so the next calls no longer request a
                        ' restart.
                        gl_iErrorCounter = 0
310:
                    Else
320:
                        Dim dy_dtActualTime As Date = Now
330:
                        ' An hour-precision key: a message is written only when the key differs
                        ' from the stored one, which limits the warning to at most one per clock
                        ' hour.
                        Dim dy_sActualTime As Object = dy_dtActualTime.ToString("yyyyMMddHH")

340:
                        If gl_sLastErrorEventlogMessage <> dy_sActualTime Then
350:
                            gl_sLastErrorEventlogMessage = dy_sActualTime
360:
                            dy_sErrorMessage = "Restart Service necessary!!! Please Restart the Service! " & vbNewLine &
                                        "Please Check, is the Service Program is started with Administrative Rights. Read the manual for more informations." & vbNewLine &
                                        "gl_iErrorCounter: " & gl_iErrorCounter.ToString() & vbNewLine &
                                        "Last selected counted Error:" & vbNewLine &
                                        gl_sLastError
370:
                            clsLog.Eventlog("fkt_scanloadSettings" & vbNewLine & dy_sErrorMessage,
                                        0,
                                        cls_LogEvents.EventFunction.Events2ScanFunction,
                                        EventLogEntryType.Information, False)
380:
                        End If
390:
                    End If
400:
                End If
410:
                ' Convert.ToInt32 on a non-numeric INI value throws, which sends the call into the
                ' catch block, raises the error counter and returns 0.
                dy_sSavetoggleSvc = clsFU.INIRead(gl_sIniFile, "Settings", "savetogglesvc", "0")
420:
                gl_iErrorCounterMAX = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, "Settings", "ErrorCountMAXService", "20"))
430:
                gl_sEventlogRate = clsFU.INIRead(gl_sIniFile, "Settings", "EventlogRateBit", "0")
440:
                clsLog.EventlogRateBit = gl_sEventlogRate

450:
                ' Also copied into gl_iScanRoutineCounter, so both hold the configured instance
                ' count after every call.
                gl_iInstanceCounterTotal = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, "Settings", "InstanceCounterTotal", "1"))
460:
                gl_iScanRoutineCounter = gl_iInstanceCounterTotal
470:
                'check save to service checker. if save to Service. then check if new values inserted.
                If dy_sSavetoggleSvc = "1" Then
480:
                    dy_iReturnValue = 2
490:
                End If

500:
                ' The project list and schedules are rebuilt only on initialisation or when the
                ' settings tool has set the global toggle.
                If bInit Or dy_sSavetoggleSvc = "1" Then

510:
                    clsLog.Eventlog("fkt_scanloadSettings" & vbNewLine & "Read Projects settings...",
                                        0,
                                        cls_LogEvents.EventFunction.Events4ProgramFunction,
                                        EventLogEntryType.Information, False)
520:
                    ' Each entry holds fields separated by "€"; the Project and Active fields are
                    ' picked by the CONST_ListEnumProjectList indexes, and a value above 0 counts
                    ' as active.
                    dy_ListSectionEntrys = clsFU.INIReadAllSection(gl_sIniFile, "Projects")

530:
                    gl_aProjectList.Clear()

                    'read all projects
540:
                    For Each dy_sLine In dy_ListSectionEntrys

550:
                        dy_aSection = dy_sLine.Split("€")

560:
                        dy_sProjectName = dy_aSection(CONST_ListEnumProjectList.Project)

570:
                        dy_iProjectActive = Int(dy_aSection(CONST_ListEnumProjectList.Active))

580:
                        If dy_iProjectActive > 0 Then

590:
                            gl_aProjectList.Add(dy_sProjectName)

600:
                            ' With a single-project licence the loop stops after the first active
                            ' entry, so later projects are ignored.
                            If gl_bLicenceOneProject = True Then
                                'only 1 Project is allowed
                                Exit For
                            End If
610:
                        End If
620:
                    Next

630:
                    '################################################

                    '--------------------------------------------------------------------------
                    'working with project data "source" "Convert" settings
                    'new project section
640:
                    ' The old list is replaced by a new list holding the same item references as
                    ' the current one. gl_ListScanRoutineData can then be cleared while the
                    ' previous items stay available for the comparison below.
                    gl_ListScanRoutineDataOld.Clear()
650:
                    gl_ListScanRoutineDataOld = New List(Of cls_ListScanRoutineData)(gl_ListScanRoutineData)

660:
                    gl_ListScanRoutineData.Clear()
670:
                    For Each dy_sSection In gl_aProjectList

680:
                        Dim newListScanRoutineData As New cls_ListScanRoutineData

690:
                        ' A project is loaded only if its own section also has ProjectActive "1".
                        ' When that key is absent or different, the project is dropped even though
                        ' the Projects section lists it as active. Its per-project savetogglesvc
                        ' is reset to "0".
                        If clsFU.INIRead(gl_sIniFile, dy_sSection, "ProjectActive", "") = "1" Then
700:
                            newListScanRoutineData.sProjectName = dy_sSection
710:
                            newListScanRoutineData.bProjectActive = Convert.ToBoolean(Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "ProjectActive", "")))
720:
                            newListScanRoutineData.sSourcepath = clsFU.INIRead(gl_sIniFile, dy_sSection, "sourcepath", "")
730:
                            newListScanRoutineData.iIntervalIndex = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "intervalindex", "0"))
740:
                            newListScanRoutineData.iWeekday = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "weekday", "0"))
750:
                            ' Missing keys fall back to 8:00, format "*" and the last 2 hours.
                            newListScanRoutineData.iHour = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "hour", "8"))
760:
                            newListScanRoutineData.iMinute = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "minute", "0"))
770:
                            newListScanRoutineData.sFormatfile = clsFU.INIRead(gl_sIniFile, dy_sSection, "formatfile", "*")
780:
                            newListScanRoutineData.iBinfilemodus = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "binfilemodus", "0"))
790:
                            newListScanRoutineData.iScanOnlyLastXHour = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, dy_sSection, "ScanOnlyLastXHour", "2"))
800:
                            'reset savetoggle
                            clsFU.INIWrite(gl_sIniFile, dy_sSection, "savetogglesvc", "0")
810:
                            gl_ListScanRoutineData.Add(newListScanRoutineData)
820:
                            dy_sLastRunHourListItem &= " >" & dy_sSection & "<" & vbNewLine
830:
                            dy_sLog.Append("------------------------------------------------------------").AppendLine()
840:
                            dy_sLog.Append(".sProjectName:" & newListScanRoutineData.sProjectName).AppendLine()
850:
                            dy_sLog.Append(".bProjectActive:" & newListScanRoutineData.bProjectActive).AppendLine()
860:
                            dy_sLog.Append(".sSourcepath:" & newListScanRoutineData.sSourcepath).AppendLine()
870:
                            dy_sLog.Append(".iIntervalIndex:" & newListScanRoutineData.iIntervalIndex).AppendLine()
880:
                            dy_sLog.Append(".iWeekday:" & newListScanRoutineData.iWeekday).AppendLine()
890:
                            dy_sLog.Append(".iHour:" & newListScanRoutineData.iHour).AppendLine()
900:
                            dy_sLog.Append(".iMinute:" & newListScanRoutineData.iMinute).AppendLine()
910:
                            dy_sLog.Append(".sFormatfile:" & newListScanRoutineData.sFormatfile).AppendLine()
920:
                            dy_sLog.Append(".iBinfilemodus:" & newListScanRoutineData.iBinfilemodus).AppendLine()
930:
                            dy_sLog.Append(".iScanOnlyLastXHour:" & newListScanRoutineData.iScanOnlyLastXHour).AppendLine()
940:
                        End If
950:
                    Next
960:
                    ' Reset so that the next call without bInit skips the reload; this call still
                    ' returns at least 2. The watchdog interval is then set from
                    ' TerminationTimeServiceMIN, so 5 minutes gives 300000 ms. A value of 0 or
                    ' less makes the Interval assignment throw, and the call returns 0.
                    clsFU.INIWrite(gl_sIniFile, "Settings", "savetogglesvc", "0")
970:
                    clsLog.Eventlog(dy_sLog, cls_LogEvents.EventFunction.Events0Main,
                           EventLogEntryType.Information, True)

980:
                    '------------------------------------------------------------------------

                    'TerminationTimeServiceMIN for convert program in minutes
                    gl_iTerminationTimeMIN = Convert.ToInt32(clsFU.INIRead(gl_sIniFile, "Settings", "TerminationTimeServiceMIN", "5"))

990:
                    'intervall in ms for timer
                    tm_terminatetime.Interval = (gl_iTerminationTimeMIN * 60 * 1000)

1000:
                    'update ini file
                    clsFU.INIWrite(gl_sIniFile, "Settings", "TerminationTimeServiceMIN", gl_iTerminationTimeMIN.ToString)

1010:
                    ' A successful reload clears the error count and deletes the status file.
                    gl_iErrorCounter = 0
1020:
                    'delete service status file
                    clsFU.DeleteFile(gl_sFileStatus, True)
1030:
                    'check if the old ScanRoutineData is different from the new one.
                    'if something changed, reset everything like iLastRunHour... and so on,
                    If gl_ListScanRoutineDataOld.Count <> gl_ListScanRoutineData.Count Then
1040:
                        ' A different number of projects counts as a changed schedule. Otherwise
                        ' each new item is matched by name against the old list.
                        dy_iReturnValue = 3
1050:
                    Else
1060:
                        ' Only hour, interval, minute, weekday, source path and format are
                        ' compared. For example, old A at hour 8 and new A at hour 9 gives 3,
                        ' while a change in binfilemodus or ScanOnlyLastXHour keeps 2.
                        Dim dy_sScanRoutineDataListItemFind As New List(Of cls_ListScanRoutineData)

1070:
                        'search in Old ScanRoutine list for actual Project Name
                        For Each dy_lScanRoutineDataSingleItem As cls_ListScanRoutineData In gl_ListScanRoutineData
1080:
                            dy_sScanRoutineDataListItemFind = New List(Of cls_ListScanRoutineData)
1090:
                            dy_sScanRoutineDataListItemFind = gl_ListScanRoutineDataOld.FindAll(Function(y) y.sProjectName = dy_lScanRoutineDataSingleItem.sProjectName)
1100:
                            ' When a project name is not found in the old list, that also counts
                            ' as a change; for example, A,B replaced by A,C gives 3.
                            If dy_sScanRoutineDataListItemFind.Count <> 0 Then
1110:
                                If dy_sScanRoutineDataListItemFind(0).iHour <> dy_lScanRoutineDataSingleItem.iHour Then
                                    dy_iReturnValue = 3
                                End If
1120:
                                If dy_sScanRoutineDataListItemFind(0).iIntervalIndex <> dy_lScanRoutineDataSingleItem.iIntervalIndex Then
                                    dy_iReturnValue = 3
                                End If
1130:
                                If dy_sScanRoutineDataListItemFind(0).iMinute <> dy_lScanRoutineDataSingleItem.iMinute Then
                                    dy_iReturnValue = 3
                                End If
1140:
                                If dy_sScanRoutineDataListItemFind(0).iWeekday <> dy_lScanRoutineDataSingleItem.iWeekday Then
                                    dy_iReturnValue = 3
                                End If
1150:
                                If dy_sScanRoutineDataListItemFind(0).sSourcepath <> dy_lScanRoutineDataSingleItem.sSourcepath Then
                                    dy_iReturnValue = 3
                                End If
1160:
                                If dy_sScanRoutineDataListItemFind(0).sFormatfile <> dy_lScanRoutineDataSingleItem.sFormatfile Then
                                    dy_iReturnValue = 3
                                End If
1170:
                            Else
1180:
                                dy_iReturnValue = 3
1190:
                            End If
1200:
                            ' One difference is enough, so the search stops at the first changed
                            ' project.
                            If dy_iReturnValue >= 3 Then
1210:
                                Exit For
                            End If
1230:
                        Next
1240:
                    End If
1250:
                End If

1260:
            Else
1270:
                ' Logged as Information, and the result stays 1.
                dy_sErrorMessage = "file not exist: " & vbNewLine & gl_sIniFile
1280:
                clsLog.Eventlog("fkt_scanloadSettings" & vbNewLine & dy_sErrorMessage,
                               0,
                               cls_LogEvents.EventFunction.Events2ScanFunction,
                               EventLogEntryType.Information, False)
1290:
            End If

1300:
            fkt_scanloadSettings = dy_iReturnValue

        Catch ex As Exception
1320:
            ' Every failure while loading raises the shared counter; once gl_iErrorCounterMAX is
            ' reached, later calls try the restart above.
            gl_iErrorCounter = gl_iErrorCounter + 1

1330:
            dy_sInfo.Append("Error Counter: " & gl_iErrorCounter).AppendLine()
1340:
            dy_sInfo.Append("Error line: " & Err.Erl).AppendLine()
1350:
            dy_sInfo.Append(ex.ToString).AppendLine()
1360:
            clsLog.Eventlog(dy_sInfo, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
1370:
            fkt_scanloadSettings = 0
        End Try

    End Function

    ''' <summary>
    ''' Compares the current day of week, hour and minute with each loaded schedule and runs
    ''' fkt_scanproject for the due projects, one after another on the calling thread. Matching is
    ''' on the exact minute, so a schedule fires only if a pass falls in that minute, and a second
    ''' pass in the same minute fires it again. Returns 10 when the error counter has reached its
    ''' limit, 100 on an exception, and 0 otherwise.
    ''' </summary>
    Private Function fkt_interval() As Integer

        Dim iActualDayOfTheWeek As Integer
        Dim iActualHour As Integer
        Dim iActualMinute As Integer

        Dim dy_lScanRoutineDataSingleItem As cls_ListScanRoutineData

10:
20:
        ' DayOfWeek counts Sunday as 0 through Saturday as 6, so the weekday setting has to use
        ' the same numbering.
        iActualDayOfTheWeek = Now.DayOfWeek
30:
        iActualHour = Now.Hour
40:
        iActualMinute = Now.Minute

50:
60:
        ' Kept for the error message: it holds the name of the last project started before an
        ' exception.
        Dim dy_sLastScannedProject As String = "Noch kein Projekt gescannt"
        Dim dy_iReturnValue As Integer = 0

70:
        Try

80:
            'only convert if there are no errors.
            If gl_iErrorCounter < gl_iErrorCounterMAX Then

            Else
90:
                ' Only the result changes here; the scan loop below still runs.
                dy_iReturnValue = 10
100:
            End If

110:
            For Each dy_lScanRoutineDataSingleItem In gl_ListScanRoutineData

120:
                ' Any value other than 0 to 3 never scans that project.
                Select Case dy_lScanRoutineDataSingleItem.iIntervalIndex
                    ' Weekly: day, hour and minute must all match, e.g. weekday 1, 8:00 runs on
                    ' Monday at 08:00.
                    Case 0
                        'only once a week
130:
                        'check the day of week
                        If iActualDayOfTheWeek = dy_lScanRoutineDataSingleItem.iWeekday Then
140:
                            If iActualHour = dy_lScanRoutineDataSingleItem.iHour Then
150:
                                If iActualMinute = dy_lScanRoutineDataSingleItem.iMinute Then
160:
                                    dy_sLastScannedProject = dy_lScanRoutineDataSingleItem.sProjectName
170:
                                    'start next working block
                                    fkt_scanproject(dy_lScanRoutineDataSingleItem)
180:
                                End If
190:
                            End If
200:
                        End If
210:

                    ' Daily: the day is ignored, so hour 8 and minute 30 runs every day at 08:30.
                    Case 1
                        'only once a day
220:
                        If iActualHour = dy_lScanRoutineDataSingleItem.iHour Then
230:
                            If iActualMinute = dy_lScanRoutineDataSingleItem.iMinute Then
240:
                                dy_sLastScannedProject = dy_lScanRoutineDataSingleItem.sProjectName
250:
                                'start next working block
                                fkt_scanproject(dy_lScanRoutineDataSingleItem)
260:
                            End If
270:
                        End If
280:

                    ' Hourly: only the minute is checked, so minute 15 runs at 10:15, 11:15 and so
                    ' on.
                    Case 2
                        'only once a hour
290:
                        If iActualMinute = dy_lScanRoutineDataSingleItem.iMinute Then
300:
                            dy_sLastScannedProject = dy_lScanRoutineDataSingleItem.sProjectName
310:
                            'start next working block
                            fkt_scanproject(dy_lScanRoutineDataSingleItem)
320:
                        End If
330:

                    ' Runs on every call of this method, whatever the time.
                    Case 3
                        'evry time
340:
                        dy_sLastScannedProject = dy_lScanRoutineDataSingleItem.sProjectName
350:
                        'start next thread working block
                        fkt_scanproject(dy_lScanRoutineDataSingleItem)
360:
                End Select

370:
            Next

380:
            ' Reached only when the loop finishes without an exception.
            gl_iDayPrev = iActualDayOfTheWeek
390:
            gl_iHourPrev = iActualHour
400:
            gl_iMinutePrev = iActualMinute

420:

        Catch ex As Exception
430:
            ' The text stored in gl_sLastError here is what fkt_scanloadSettings shows in its
            ' restart warning.
            gl_iErrorCounter = gl_iErrorCounter + 1

440:
            dy_sErrorMessage = "Error Counter: " & gl_iErrorCounter & vbNewLine

450:
            dy_sErrorMessage &= "Error line: " & Err.Erl

460:
            dy_sErrorMessage &= "Last scanned Project: >" & dy_sLastScannedProject & "<" & vbNewLine
            gl_sLastError = Now.ToString
470:
            gl_sLastError &= (dy_sErrorMessage & vbNewLine & ex.ToString)
480:
            clsLog.Eventlog("mod_scanroutine.fkt_interval" & vbNewLine & gl_sLastError, 0,
                            cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
490:
            dy_iReturnValue = 100

500:
        End Try

        Return dy_iReturnValue

    End Function

    ''' <summary>
    ''' Searches the project's source path and all its subfolders for each ';'-separated pattern. It
    ''' keeps files that are recent enough and not in use, and queues each new file name as a
    ''' cls_ListConvertFileStack entry that runs AdvancedSmartMove.exe. Nothing is converted here.
    ''' Returns 10 when the error counter is at its limit (the scan still runs), 100 when the outer
    ''' catch is reached, and 0 otherwise.
    ''' </summary>
    Public Function fkt_scanproject(ListItemScanRoutineData As cls_ListScanRoutineData) As Integer

        Dim dy_filesinfolder As System.Collections.ArrayList
        Dim dy_filesinfolderSliced As System.Collections.ArrayList

        Dim dy_sSourcefile As String

        Dim dy_iReturnValue As Integer

        Dim dy_bDoNotAddFileToStakc As Boolean
        Dim dy_iFilesAddedToStackActualProject As Integer

        Dim dy_ListSearchResult As List(Of cls_ListConvertFileStack)
        Dim dy_NewListConvertFileStackItem As cls_ListConvertFileStack

        Dim dy_aFormatfile() As String
        Dim dy_lastwritetime As Date
        Dim dy_iDiffhour As Integer

        Dim dy_sRootPath As String

        Dim dy_sFilenameOnly As String
        Dim dy_sPathOnly As String
        Dim dy_sSubFolder As String
        Dim dy_sAdditionalSignAtSubFolder As String

        Dim dy_sParameter As String

10:
        Dim dy_sLog As New Text.StringBuilder
20:
        dy_sLog.Append("mod_scanroutine.fkt_scanproject").AppendLine()
30:
40:
50:
        dy_filesinfolder = New ArrayList
60:
        dy_filesinfolderSliced = New ArrayList
70:
        dy_sParameter = ""
80:
90:
        dy_sFilenameOnly = ""
100:
110:
        dy_iReturnValue = 0
120:
130:
140:

        Try

150:
            dy_ListSearchResult = New List(Of cls_ListConvertFileStack)
160:
            dy_NewListConvertFileStackItem = New cls_ListConvertFileStack
170:
            dy_iFilesAddedToStackActualProject = 0
180:
190:
            ' "*.pdf;*.txt" gives two patterns. A file matching both is found twice, and the
            ' second copy is skipped because its name is already in the stack.
            dy_aFormatfile = ListItemScanRoutineData.sFormatfile.Split(";")

200:
            If gl_iErrorCounter < gl_iErrorCounterMAX Then
            Else
210:
                dy_sLog.Append("Error Counter >= MAX: " & gl_iErrorCounter).AppendLine()
220:
                dy_iReturnValue = 10
230:
            End If
240:
            ' The path is concatenated directly, so gl_sPathAllUserApplication must end with a
            ' separator. A new file gets a single header line.
            If ListItemScanRoutineData.iBinfilemodus = 1 Then
250:
                gl_sSourcefiledb = gl_sPathAllUserApplication & ListItemScanRoutineData.sProjectName.Trim() & "_Sourcefile.db"

260:
                If clsFU.FileExists(gl_sSourcefiledb) = False Then
270:
                    clsFU.FileAppend(gl_sSourcefiledb, "INDEX FILE DATABASE")
280:
                End If
290:
            End If
300:
            dy_sLog.Append("Scan Source path " & ListItemScanRoutineData.sSourcepath).AppendLine()

310:
            dy_sRootPath = ListItemScanRoutineData.sSourcepath
320:
330:
340:
350:
            dy_sLog.Append("sSourcepath" & ListItemScanRoutineData.sSourcepath).AppendLine()
360:
            dy_sLog.Append("iScanOnlyLastXHour" & ListItemScanRoutineData.iScanOnlyLastXHour).AppendLine()
370:
            dy_filesinfolder.Clear()

380:
            dy_filesinfolderSliced.Clear()

390:
            Dim _dySearchPattern As String
            For Each _dySearchPattern In dy_aFormatfile

400:
                ' A missing source folder makes GetFiles throw; the whole project scan then ends
                ' in the outer catch and returns 100.
                Dim di As New IO.DirectoryInfo(dy_sRootPath)
410:
                Dim aryFi As IO.FileInfo() = di.GetFiles(_dySearchPattern, System.IO.SearchOption.AllDirectories)
                Dim fi As IO.FileInfo
420:
                For Each fi In aryFi
430:
                    dy_lastwritetime = System.IO.File.GetLastWriteTime(fi.FullName)
440:
                    ' DateDiff counts hour boundaries crossed, not full hours: written at 09:59
                    ' and checked at 10:01 gives 1.
                    dy_iDiffhour = DateDiff(DateInterval.Hour, dy_lastwritetime, Now)
450:
                    'only if the file is newer then X hours.
                    If dy_iDiffhour <= ListItemScanRoutineData.iScanOnlyLastXHour Or ListItemScanRoutineData.iScanOnlyLastXHour = 0 Then
460:
                        ' Files that are still in use are left out and picked up again by a later
                        ' scan, if they are still within the hour window.
                        If clsFU.FileNotInUse(fi.FullName) = True Then
470:
                            dy_filesinfolder.Add(fi.FullName)
480:
                            dy_sLog.Append("dy_iDiffhour:" & dy_iDiffhour.ToString() & "  >Add File: " & fi.FullName).AppendLine()
490:
                        End If
500:
                    End If
510:
                Next
520:
            Next

530:
            dy_sLog.Append("found count files: " & dy_filesinfolder.Count).AppendLine()
540:
            For Each dy_sSourcefile In dy_filesinfolder

550:
                Try
560:
                    ' Duplicates are found by this file name alone, across all projects. A second
                    ' file with the same name in another folder is skipped as long as the first
                    ' one is still in the stack.
                    dy_sFilenameOnly = clsFU.GetFileNameOnly(dy_sSourcefile, True)

570:
                    dy_bDoNotAddFileToStakc = False

580:
                    If dy_bDoNotAddFileToStakc = False Then
590:
                        dy_ListSearchResult = New List(Of cls_ListConvertFileStack)
600:
                        ' The stack is locked on the list object itself, the same lock that is
                        ' held when adding below.
                        SyncLock gl_ListConvertFileStack
                            dy_ListSearchResult = gl_ListConvertFileStack.FindAll(Function(y) y.sFilename = dy_sFilenameOnly)
                        End SyncLock
610:
                        If dy_ListSearchResult.Count <> 0 Then
620:
                            dy_bDoNotAddFileToStakc = True
630:
                        End If
640:
                    End If
650:

                    If dy_bDoNotAddFileToStakc = False Then
660:
                        'generate Convertfile to stack list
                        dy_sPathOnly = clsFU.GetPathOnly(dy_sSourcefile, True)
670:
                        dy_sPathOnly = clsFU.AddBackSlash(dy_sPathOnly)
680:
                        dy_sAdditionalSignAtSubFolder = clsFU.AddBackSlash(ListItemScanRoutineData.sSourcepath)
690:
                        ' Path below the source folder with the backslashes removed. For source
                        ' C:\In and file C:\In\a\b\x.pdf, the path C:\In\a\b\ becomes "\a\b\" and
                        ' then "ab". Nested folders are therefore flattened into one name.
                        If dy_sPathOnly.Length > ListItemScanRoutineData.sSourcepath.Length Then

700:
                            dy_sSubFolder = dy_sPathOnly.Substring(ListItemScanRoutineData.sSourcepath.Length)
710:
                            dy_sSubFolder = dy_sSubFolder.Replace("\", "").Trim
720:

                        Else
730:
                            dy_sSubFolder = ""
740:
                        End If

750:
                        ' All values are quoted, so paths with spaces stay single arguments for
                        ' AdvancedSmartMove.exe.
                        dy_sParameter = " /STARTSFROMSERVICE "
760:
                        dy_sParameter &= " /PROJECT:" & """" & ListItemScanRoutineData.sProjectName.Trim() & """"
770:
                        dy_sParameter &= " /SOURCE:" & """" & dy_sSourcefile & """"
780:
                        dy_sParameter &= " /SUBFOLDER:" & """" & dy_sSubFolder & """"
790:
                        ' This module-level message is what fkt_StartSoftwareForConverting logs
                        ' later, so it describes the last file queued by any scan.
                        dy_sErrorMessage = "Convert Project: " & ListItemScanRoutineData.sProjectName.Trim() & vbNewLine &
                                           "SOURCE: " & dy_sSourcefile & vbNewLine &
                                           "SUBFOLDER:" & dy_sSubFolder & vbNewLine &
                                           gl_sPathApplication & vbNewLine &
                                           dy_sParameter

800:
                        dy_NewListConvertFileStackItem = New cls_ListConvertFileStack
810:
                        dy_NewListConvertFileStackItem.sProjectName = ListItemScanRoutineData.sProjectName.Trim()
820:
                        dy_NewListConvertFileStackItem.sExeParameter = dy_sParameter
830:
                        dy_NewListConvertFileStackItem.sFilename = clsFU.GetFileNameOnly(dy_sSourcefile, True)
840:
                        dy_NewListConvertFileStackItem.sExeFile = gl_sPathApplication & "\AdvancedSmartMove.exe"
850:
                        ' The add happens under the lock, because other code reading the stack
                        ' holds the same lock.
                        SyncLock gl_ListConvertFileStack
                            gl_ListConvertFileStack.Add(dy_NewListConvertFileStackItem)
                        End SyncLock
860:
                        ' Counted per call; only this count decides whether the status and summary
                        ' log are written.
                        dy_iFilesAddedToStackActualProject += 1
870:
                    End If
880:

                Catch ex As Exception
890:
                    ' A failure with one file is logged and the loop goes on with the next one,
                    ' without touching the error counter.
                    dy_sLog.Append("Error line: " & Err.Erl).AppendLine()
900:
                    dy_sLog.Append(ex.ToString).AppendLine()
910:
                    clsLog.Eventlog(dy_sLog, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
920:
                End Try
930:
            Next
940:

            'if new files in Stack ist inserted
            If dy_iFilesAddedToStackActualProject > 0 Then
950:
                ' The status uses the last item queued in this scan.
                fkt_setstatus(dy_NewListConvertFileStackItem, "new files added to stack: " & dy_iFilesAddedToStackActualProject.ToString() & "        " & Now())

960:
                dy_sLog.Append("Total files in stack: " & gl_ListConvertFileStack.Count.ToString & "    ScanFile Thread for Project: >" & ListItemScanRoutineData.sProjectName & "<  new files added: " & dy_iFilesAddedToStackActualProject.ToString()).AppendLine()
970:
                clsLog.Eventlog(dy_sLog, cls_LogEvents.EventFunction.Events2ScanFunction, EventLogEntryType.Information, True)
980:
            End If

990:

        Catch ex As Exception
1000:
            ' Reached for errors outside the per-file loop, such as a missing folder or a bad
            ' pattern; these count towards the restart limit.
            gl_iErrorCounter = gl_iErrorCounter + 1
1010:
            dy_sLog.Append("Error Counter: " & gl_iErrorCounter).AppendLine()
1020:
            dy_sLog.Append("Error line: " & Err.Erl).AppendLine()
1030:
            dy_sLog.Append(ex.ToString).AppendLine()
1040:
            clsLog.Eventlog(dy_sLog, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
1050:
            gl_sLastError = Now.ToString
1060:
            gl_sLastError &= dy_sLog.ToString
1070:
            dy_iReturnValue = 100
1080:
        End Try

1090:
        fkt_scanproject = dy_iReturnValue

    End Function


    ''' <summary>
    ''' Runs one queued converter command and blocks until it ends or the termination time passes.
    ''' Returns the value from fkt_startandwait (above 0 counts as an error) or 1 when an exception
    ''' is caught. While waiting, tm_terminatetime is enabled so that its handler can kill the
    ''' process.
    ''' </summary>
    Public Function fkt_StartSoftwareForConverting(ByRef dy_ListConvertFileStackItem As cls_ListConvertFileStack) As Integer

        Dim dy_iReturnValue As Integer

10:
        Dim dy_sLog As New Text.StringBuilder
20:
        dy_sLog.Append("mod_scanroutine.fkt_StartSoftwareForConverting").AppendLine()
30:
        dy_sLog.Append(dy_ListConvertFileStackItem.sFilename).AppendLine()
40:
        dy_iReturnValue = 0

50:
        Try
60:
            ' dy_sErrorMessage is module-wide text, last set by whichever method wrote it before
            ' this call.
            clsLog.Eventlog("fkt_scanproject" & vbNewLine & dy_sErrorMessage, 0, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, False)
70:
            fkt_setstatus(dy_ListConvertFileStackItem, dy_ListConvertFileStackItem.sFilename & "        " & Now())

80:
            ' The structure is filled so that tm_terminatetime_Elapsed can pass it to
            ' ShellAndWaitTerminate; the launch itself goes through fkt_startandwait with the same
            ' values.
            With mtShellAndWait
90:
                .bNoTerminate = True
100:
                .lMilliseconds = gl_iTerminationTimeMIN * 60 * 1000
110:
                .bLogFile = False
120:
                .sCommand = dy_ListConvertFileStackItem.sExeFile
130:
                .sArguments = dy_ListConvertFileStackItem.sExeParameter
140:
            End With
150:
            ' Enabling restarts the countdown, e.g. 5 minutes gives 300000 ms, the same limit that
            ' is passed to fkt_startandwait below.
            tm_terminatetime.Enabled = True
160:
            dy_iReturnValue = fkt_startandwait(dy_ListConvertFileStackItem.sExeFile, dy_ListConvertFileStackItem.sExeParameter, gl_iTerminationTimeMIN * 60 * 1000)
170:
            ' Disabled again as soon as the wait returns, so a finished run is not killed later.
            tm_terminatetime.Enabled = False

180:
            fkt_setstatus(dy_ListConvertFileStackItem, "waiting for next file...")

            'Wait only for logging and all in the next minute.
190:
            Wait(2000)

200:
            ' Only positive exit codes count as errors; 0 and negative values leave the counter
            ' unchanged.
            If dy_iReturnValue > 0 Then

210:
                ' Workers of one pass can fail at the same moment, so the count goes up atomically.
                Threading.Interlocked.Increment(gl_iErrorCounter)
220:
                dy_sErrorMessage = "Error Counter: " & gl_iErrorCounter & vbNewLine
230:
                dy_sErrorMessage &= "Software ends with Error ExitCode " & dy_iReturnValue.ToString & "!! the Argument was: " & dy_ListConvertFileStackItem.sExeParameter & vbNewLine
240:
                gl_sLastError = Now.ToString
250:
                gl_sLastError &= dy_sErrorMessage
260:
                clsLog.Eventlog("mod_scanroutine.fkt_scanproject" & vbNewLine & dy_sErrorMessage, 0,
                                       cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
270:
            End If
280:

        Catch ex As Exception
290:
            dy_sLog.Append("Error line: " & Err.Erl).AppendLine()
300:
            dy_sLog.Append(ex.ToString).AppendLine()
310:
            clsLog.Eventlog(dy_sLog, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
320:
            ' An exception here is logged but not added to gl_iErrorCounter; the caller gets 1.
            dy_iReturnValue = 1
330:
        End Try

340:
        fkt_StartSoftwareForConverting = dy_iReturnValue

    End Function

    ''' <summary>
    ''' Fires on a thread-pool thread when a converter run exceeds the termination time.
    ''' </summary>
    Private Sub tm_terminatetime_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles tm_terminatetime.Elapsed

        dy_sErrorMessage = "Software will be kill after long time..."
        clsLog.Eventlog("fkt_RestartService" & vbNewLine & dy_sErrorMessage,
            0,
            cls_LogEvents.EventFunction.Events2ScanFunction,
            EventLogEntryType.Information, False)

        ' Disabled first, because AutoReset would otherwise raise the event again during the wait
        ' and the kill below.
        tm_terminatetime.Enabled = False

        ' First tries to end the process through the structure set up by
        ' fkt_StartSoftwareForConverting.
        ShellAndWaitTerminate(mtShellAndWait)

        'waiting for the real end...
        Wait(2000)

        Dim dy_sParameter As String

        ' As a fallback, wmic deletes every process named AdvancedSmartMove.exe on the machine,
        ' not only the one that was started here.
        Dim dy_sCommand As String = "wmic"
        dy_sParameter = "process where name='AdvancedSmartMove.exe' delete"

        dy_sErrorMessage = "KILL Software... " & vbNewLine &
           gl_sPathApplication & vbNewLine &
           dy_sParameter
        clsLog.Eventlog("fkt_RestartService" & vbNewLine & dy_sErrorMessage,
                                0,
                                cls_LogEvents.EventFunction.Events2ScanFunction,
                                EventLogEntryType.Information, False)

        With mtShellAndWaitTerminate
            .bNoTerminate = False
            .bLogFile = False
            .sCommand = dy_sCommand
            .sArguments = dy_sParameter
        End With
        ' Runs with bNoTerminate False through the second structure, so mtShellAndWait stays as
        ' the converter run left it.
        ShellAndWait(mtShellAndWaitTerminate)

    End Sub

End Module
