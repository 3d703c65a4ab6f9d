Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' cls_data as a program uses it: one instance, a recorder file by name, the made-up recordings of
''' stubs/recordings (each family's module tests describe them).
''' </summary>
Public Class ClsDataTests

    Private ReadOnly m_clsData As New cls_data

    Public Sub New()
        ' Dates and numbers are compared as fixed texts below (for example "05/06/2024 08:30:03"
        ' and 123.45), so the test thread gets the invariant culture: month/day/year order and a
        ' dot as decimal separator. xUnit builds a new instance, and so runs this constructor, for
        ' every test.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' The path is resolved against the test assembly's base directory, so the tests do not depend
    ''' on the current working directory.
    ''' </summary>
    Private Shared Function Recording(ByVal sName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", sName)
    End Function

    ''' <summary>
    ''' Polls every 50 ms for up to 10 seconds. Use it for state that another thread changes, such
    ''' as the please-wait form appearing or being disposed.
    ''' </summary>
    Private Shared Function WaitFor(ByVal fCondition As Func(Of Boolean)) As Boolean
        Dim dy_sw As Stopwatch = Stopwatch.StartNew
        While Not fCondition() AndAlso dy_sw.ElapsedMilliseconds < 10000
            Thread.Sleep(50)
        End While
        ' The condition is checked once more after the loop, so a condition that became true
        ' during the last sleep still counts as met.
        Return fCondition()
    End Function

    <Fact>
    Public Sub FileInfoGoesToTheReaderOfTheExtension()
        ' Each tuple pairs a recording with the device type expected from the extension dispatch.
        ' The two .DAD files give DX1006 and FX1012, so within one extension the device type comes
        ' from the file's content.
        Dim dy_cases = {("furnace.MXD", "MX100"), ("boiler.DAD", "DX1006"), ("kiln.DAD", "FX1012"), ("kiln.DDS", "DX106"), ("kiln.CDS", "CX2020"),
                        ("press.DBD", "DXP220"), ("plant.GDS", "GX20-2"), ("vibration.WDF", "DL850")}
        For Each dy_case In dy_cases
            ' Every reader writes its readable lines into the ListBox it is given. It returns a
            ' two-dimensional Array of (row, column), with the key in column 0 and the value in
            ' column 1.
            Dim dy_ar As Array = m_clsData.cfkt_ReadFileInfo(Recording(dy_case.Item1), New ListBox)
            ' Checking the key "sDeviceType" together with its value catches a shifted row layout,
            ' not only a wrong value.
            Assert.Equal({"sDeviceType", dy_case.Item2}, {dy_ar.GetValue(1, 0), dy_ar.GetValue(1, 1)})
        Next
        ' An unknown extension is read as a DX file.
        Dim dy_sOther As String = Path.Combine(Path.GetTempPath(), "norviza-kiln.REC")
        ' The copy is written with overwrite on, so a copy left behind by an earlier interrupted
        ' run does not make File.Copy fail.
        File.Copy(Recording("kiln.DDS"), dy_sOther, True)
        Assert.Equal("DX106", m_clsData.cfkt_ReadFileInfo(dy_sOther, New ListBox).GetValue(1, 1))
        ' The delete is reached only when the assertion before it passes.
        File.Delete(dy_sOther)

        ' The family calls; the DXADV one hands FX1K files to the FX1K reader (20 rows, no log and
        ' sign counts), which the extension dispatch above does not.
        Dim dy_family As New List(Of (String, Func(Of String, ListBox, Array), String)) From {
            ("kiln.DDS", Function(f, l) m_clsData.cfkt_ReadDXFileInfo(f, l), "DX106"), ("boiler.DAD", Function(f, l) m_clsData.cfkt_ReadDXADVFileInfo(f, l), "DX1006"),
            ("kiln.DAD", Function(f, l) m_clsData.cfkt_ReadDXADVFileInfo(f, l), "FX1012"), ("kiln.DAD", Function(f, l) m_clsData.cfkt_ReadFX1KFileInfo(f, l), "FX1012"),
            ("press.DBD", Function(f, l) m_clsData.cfkt_ReadDXPFileInfo(f, l), "DXP220"), ("furnace.MXD", Function(f, l) m_clsData.cfkt_ReadMXFileInfo(f, l), "MX100"),
            ("kiln.CDS", Function(f, l) m_clsData.cfkt_ReadCXFileInfo(f, l), "CX2020"), ("plant.GDS", Function(f, l) m_clsData.cfkt_ReadGXFileInfo(f, l), "GX20-2"),
            ("vibration.WDF", Function(f, l) m_clsData.cfkt_ReadDL850FileInfo(f, l), "DL850")}
        ' Each family's entry point is called directly. Besides returning the array, each one must
        ' add a "Device Type:" line, with a tab before the value, to its ListBox.
        For Each dy_case In dy_family
            Dim dy_lst As New ListBox
            ' Row 1, column 1 is the device-type value, as in the extension-dispatch check above.
            Assert.Equal(dy_case.Item3, dy_case.Item2(Recording(dy_case.Item1), dy_lst).GetValue(1, 1))
            Assert.Contains("Device Type: " & vbTab & dy_case.Item3, dy_lst.Items.Cast(Of String))
        Next
        ' The same FX1K file gives 22 rows through the extension dispatch but 20 through
        ' cfkt_ReadDXADVFileInfo. The two extra rows are the log and signature counts that the
        ' FX1K reader leaves out.
        Assert.Equal(22, m_clsData.cfkt_ReadFileInfo(Recording("kiln.DAD"), New ListBox).GetLength(0))
        Assert.Equal(20, m_clsData.cfkt_ReadDXADVFileInfo(Recording("kiln.DAD"), New ListBox).GetLength(0))
    End Sub

    <Fact>
    Public Sub FileInfoOfAFileThatCannotBeOpenedGivesTheErrorNotTheLastFilesHeader()
        ' Every missing file comes right after a successful read through the same reader. If a
        ' reader kept the previous file's header in shared state, it would show up here as a
        ' Device Type line for the missing file.
        Dim dy_readers As New List(Of (String, Func(Of String, ListBox, Array))) From {
            ("boiler.DAD", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)), ("nothere.DSD", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)),
            ("kiln.DAD", Function(f, l) m_clsData.cfkt_ReadFX1KFileInfo(f, l)), ("nothere.DAE", Function(f, l) m_clsData.cfkt_ReadFX1KFileInfo(f, l)),
            ("plant.GDS", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)), ("nothere.GSD", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)),
            ("kiln.CDS", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)), ("nothere.CDS", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)),
            ("press.DBD", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l)), ("nothere.DBE", Function(f, l) m_clsData.cfkt_ReadFileInfo(f, l))}
        For Each dy_case In dy_readers
            Dim dy_lst As New ListBox
            Dim dy_ar As Array = dy_case.Item2(Recording(dy_case.Item1), dy_lst)
            ' No file under recordings has a name starting with "nothere", so these cases exercise
            ' the open failure.
            If dy_case.Item1.StartsWith("nothere") Then
                Assert.Null(dy_ar)
                ' On failure the reader returns Nothing and puts the exception text in the
                ' ListBox. That text names IOException and the missing file's name.
                Assert.Contains(dy_lst.Items.Cast(Of String), Function(s) s.Contains("IOException") AndAlso s.Contains("nothere"))
                Assert.DoesNotContain(dy_lst.Items.Cast(Of String), Function(s) s.StartsWith("Device Type"))
            Else
                Assert.NotNull(dy_ar)
            End If
        Next
    End Sub

    <Fact>
    Public Sub MeasDataExGivesOneChannelOfEveryFamily()
        ' Each tuple holds the recording, the expected sample count for channel "1" and that
        ' channel's first value. kiln.DAD holds four samples, the others six.
        Dim dy_cases = {("furnace.MXD", 6, 456.7), ("boiler.DAD", 6, 123.45), ("kiln.DAD", 4, 1200.0), ("kiln.DDS", 6, 1013.0), ("kiln.CDS", 6, -12.34),
                        ("press.DBD", 6, 12.34), ("plant.GDS", 6, 12.0)}
        For Each dy_case In dy_cases
            ' sChannel is passed ByRef. On success the call replaces it with the channel's name,
            ' and on failure with the error text.
            Dim iCount As Integer, sChannel As String = "1", dY As Double() = Nothing, sX As String() = Nothing
            ' A return of 0 means success. The X labels come back as strings in this overload.
            Assert.Equal(0, m_clsData.cfkt_GetMeasDataEx(Recording(dy_case.Item1), iCount, sChannel, dY, sX))
            Assert.Equal(dy_case.Item2, iCount)
            ' The third argument compares the doubles to 6 decimal places.
            Assert.Equal(dy_case.Item3, dY(0), 6)
            ' There is one X label per returned sample.
            Assert.Equal(iCount, sX.Length)
        Next
    End Sub

    <Fact>
    Public Sub MeasDataExReadsAFileOnceAndAnswersEachChannelFromMemory()
        ' In this test the text "1" yields CH02 and "first" yields CH01.
        Dim sFile As String = Recording("boiler.DAD")
        Dim iCount As Integer, sChannel As String = "1", dY As Double() = Nothing, sX As String() = Nothing, dtX As Date() = Nothing
        Assert.Equal(0, m_clsData.cfkt_GetMeasDataEx(sFile, iCount, sChannel, dY, sX))
        Assert.Equal(Of Object)({"CH02", 6}, {sChannel, iCount})
        Assert.Equal({123.45, 123.5, 123.6, 123.7, 123.8, 123.9}, dY)
        Assert.Equal("05/06/2024 08:30:03", sX(2))
        ' After a single call the cache holds 24 entries, more than the six values of the
        ' requested channel. This is what lets later channels of the same file be answered without
        ' reading it again.
        Assert.Equal(24, m_clsData.gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Count)

        ' The next channel of the same file comes from the cached list, also as dates.
        m_clsData.gl_ListMeasurementValueFile_GetMeasDataExSpeicher.First(Function(v) v.ChannelIndex = 0).ValueMin = -1
        sChannel = "first"
        ' This overload returns the X axis as Date values instead of strings.
        Assert.Equal(0, m_clsData.cfkt_GetMeasDataEx(sFile, iCount, sChannel, dY, dtX))
        ' dtX(0) is the first sample time, 08:30:00, two seconds before the 08:30:03 seen at index
        ' 2 above.
        Assert.Equal(Of Object)({"CH01", 6, -1.0, New Date(2024, 5, 6, 8, 30, 0)}, {sChannel, iCount, dY(0), dtX(0)})

        ' A channel the file lacks fails with the error text and the line label.
        sChannel = "9"
        ' A return of 1 means failure. The error text comes back in sChannel and the label value
        ' in iCount.
        Assert.Equal(1, m_clsData.cfkt_GetMeasDataEx(sFile, iCount, sChannel, dY, sX))
        Assert.StartsWith("cls_data.cfkt_GetMeasDataEx", sChannel)
        Assert.Equal(430, iCount)
        ' On failure the value array is Nothing rather than empty.
        Assert.Null(dY)

        ' WDF files give the empty answer.
        sChannel = "1"
        ' For a WDF file the call succeeds (returns 0) but hands back channel "0", count 0 and
        ' Nothing for both arrays.
        Assert.Equal(0, m_clsData.cfkt_GetMeasDataEx(Recording("vibration.WDF"), iCount, sChannel, dY, dtX))
        Assert.Equal(Of Object)({"0", 0, Nothing, Nothing}, {sChannel, iCount, dY, dtX})
    End Sub

    <Fact>
    Public Sub FamilyCallsRouteFX1KFilesAndHandBackEveryOutput()
        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = ""
        Dim sSampleRate As String = "", sTimeCorrect As String = "", sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = ""
        Dim sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = "", sStartingCond As String = "", sDividingCond As String = ""
        Dim sGroupName As String = "", sStartDate As String = "", sStartTimeMsec As String = ""
        Dim lCRCStatus, lMeas, lMath, lExt, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels As Integer
        ' Each tuple holds the file, device type, start and end times, and the expected log and
        ' signature counts. The -1 for kiln.DAD is the preset from the next line, meaning the
        ' count is left untouched.
        For Each dy_case In {("boiler.DAD", "DX1006", "08:30:00", "08:30:08", 2), ("kiln.DAD", "FX1012", "22:15:00", "22:15:06", -1)}
            ' The counts are reset to -1 on every pass. Otherwise the FX1K case could pass on
            ' values left over from the DX1006 file.
            Dim sStartTimeEasy As String = "", sEndTimeEasy As String = "", lLogNum As Integer = -1, lSignatureNum As Integer = -1
            ' Called with handle 0 and a path, the call takes every value from the named file. The
            ' FX1K file is routed to its own reader even though it has a .DAD name.
            m_clsData.cDXADVGetInfo(0, Recording(dy_case.Item1), lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeas, lMath, lExt, lValid, sStartTime, sEndTime, sSampleRate,
                                    sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy,
                                    sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels,
                                    sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, lLogNum, lSignatureNum)
            ' FX1K files keep the caller's log and signature counts.
            Assert.Equal(Of Object)({dy_case.Item2, dy_case.Item3, dy_case.Item4, dy_case.Item5, dy_case.Item5},
                                    {sDeviceType, sStartTimeEasy, sEndTimeEasy, lLogNum, lSignatureNum})
        Next
        Dim sUserName As String() = Nothing, sUserID As String() = Nothing, sUserPW As String() = Nothing
        ' For the FX1K file the call returns False and leaves the output arrays Nothing. For
        ' boiler.DAD it returns True.
        Assert.False(m_clsData.cDXADVGetUserInfo(Recording("kiln.DAD"), sUserName, sUserID, sUserPW))
        Assert.Null(sUserName)
        Assert.True(m_clsData.cDXADVGetUserInfo(Recording("boiler.DAD"), sUserName, sUserID, sUserPW))

        ' A handle the caller opened is used and left open.
        Dim iHandle As Integer
        ' The stored values are cleared before the caller opens its own handle.
        m_clsData.cDXAClearValues()
        ' The handle is returned ByRef. It comes back non-zero after a successful open.
        m_clsData.cDllDXADVOpenReadFile(Recording("boiler.DAD"), iHandle)
        Assert.NotEqual(0, iHandle)
        ' With a non-zero handle, the event and alarm calls use that open file: 4 events and 6
        ' alarms. They do not close it.
        Assert.Equal(4, m_clsData.cDXADVGetEventInfoEx(iHandle, Recording("boiler.DAD"), False).Count)
        Assert.Equal(6, m_clsData.cDXADVGetAlarmInfoEx(iHandle, Recording("boiler.DAD"), False).Count)
        ' The caller opened the handle, so the caller closes it.
        m_clsData.cDllDXADVCloseFile(iHandle)
    End Sub

    <Fact>
    Public Sub SeriesAnalysisOnARecordedChannel()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' CH01: 25.0, 25.1, 25.3, 24.8, 24.7, 24.6 at the seconds ...200, 202, 203, 205, 206, 208.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = m_clsData.cDXADVGetMeasDataEx(0, Recording("boiler.DAD"), sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing, False)
        Dim dy_item As cls_ListMeasurementValues = Nothing
        ' The window runs from the start time to start plus 3 seconds, both ends included. From
        ' 202 it covers 25.1, 25.3 and 24.8, so the maximum is 25.3 at index 2.
        Assert.Equal(25.3, cls_data.MaxWertAbZeitpunktInSec(dy_lst, 1714984202, 3, dy_item))
        Assert.Equal(2, dy_item.MeasurementIndex)
        ' The same window's minimum is 24.8, which sits at 205 = 202 + 3. That proves the end of
        ' the window is included.
        Assert.Equal(24.8, cls_data.MinWertAbZeitpunktInSec(dy_lst, 1714984202, 3, dy_item))
        ' A zero-length window holds only the item at 205 itself.
        Assert.Equal(24.8, cls_data.MaxWertAbZeitpunktInSec(dy_lst, 1714984205, 0, dy_item))
        ' The overshoot has no lower bound.
        Assert.Equal(25.3, cls_data.OverShootWertBisEndeStabilisierungsPeriodeInSec(dy_lst, 1714984205, 0, dy_item))
        ' From 203 the band is 25 to 26. 25.3 lies inside it, and 24.8 at index 3 is the first
        ' value outside.
        Assert.Equal(3, cls_data.ErsterWertAusserhalbBereichAbZeitpunktInSec(dy_lst, 1714984203, 25, 26).MeasurementIndex)
        ' Consecutive steps within 0.15 are 0→1 (0.1), 3→4 (0.1) and 4→5 (0.1). The first run of
        ' two such steps begins with the step 3→4, so its earlier item, index 3, is returned.
        Assert.Equal(3, cls_data.ErsterWertImStabilisierungsBereichInSec(dy_lst, 0, 24, 26, 0.15, 2).MeasurementIndex)
    End Sub

    ''' <summary>
    ''' Arguments alternate time then value, so an even count is needed. MeasurementIndex is the
    ''' pair's position: Series(0, 5, 10, -3) gives indexes 0 and 1.
    ''' </summary>
    Private Shared Function Series(ParamArray dy_values As Double()) As List(Of cls_ListMeasurementValues)
        ' (time, value) pairs
        Dim dy_lst As New List(Of cls_ListMeasurementValues)
        For i As Integer = 0 To dy_values.Length - 1 Step 2
            dy_lst.Add(New cls_ListMeasurementValues With {.lTimeInSec = CLng(dy_values(i)), .ValueMin = dy_values(i + 1), .MeasurementIndex = i \ 2})
        Next
        Return dy_lst
    End Function

    <Fact>
    Public Sub WindowSearchesKeepTheirBoundsAndGiveZeroWhenNothingFalls()
        ' The times are 0, 10, 15 and 16, with values 5, -3, -7 and 9.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = Series(0, 5, 10, -3, 15, -7, 16, 9)
        Dim dy_item As cls_ListMeasurementValues = Nothing
        ' Only negative values in the window: the first one found replaces the start value 0.
        Assert.Equal(-3.0, cls_data.MaxWertAbZeitpunktInSec(dy_lst, 10, 5, dy_item))
        ' The window 10 to 15 holds -3 and -7, so the minimum is -7.
        Assert.Equal(-7.0, cls_data.MinWertAbZeitpunktInSec(dy_lst, 10, 5, dy_item))
        Assert.Equal(5.0, cls_data.OverShootWertBisEndeStabilisierungsPeriodeInSec(dy_lst, 10, 5, dy_item))
        Assert.Equal(0, dy_item.MeasurementIndex)
        ' No item has a time from 20 to 25, so the result is 0.
        Assert.Equal(0.0, cls_data.MaxWertAbZeitpunktInSec(dy_lst, 20, 5, dy_item))
        ' An empty list also gives 0, and the out item does not come back as Nothing.
        Assert.Equal(0.0, cls_data.MinWertAbZeitpunktInSec(New List(Of cls_ListMeasurementValues), 0, 5, dy_item))
        Assert.NotNull(dy_item)
    End Sub

    <Fact>
    Public Sub FirstValueOutsideABandOrTheLastItem()
        ' The times are 0, 5, 6 and 7, with values 25, 15, 22 and 8.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = Series(0, 25, 5, 15, 6, 22, 7, 8)
        ' From time 5 the band is 10 to 20. 15 is inside, so 22 at index 2 is the first value
        ' outside.
        Assert.Equal(2, cls_data.ErsterWertAusserhalbBereichAbZeitpunktInSec(dy_lst, 5, 10, 20).MeasurementIndex)
        ' When every value from the start lies inside the band, the last item (index 3) is
        ' returned instead of Nothing.
        Assert.Equal(3, cls_data.ErsterWertAusserhalbBereichAbZeitpunktInSec(dy_lst, 5, 0, 30).MeasurementIndex)
        ' An empty list throws ArgumentOutOfRangeException instead of returning Nothing.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() cls_data.ErsterWertAusserhalbBereichAbZeitpunktInSec(New List(Of cls_ListMeasurementValues), 0, 0, 1))
    End Sub

    <Fact>
    Public Sub StableRunStartsAtThePartnerOfItsFirstStep()
        Dim dy_lst As List(Of cls_ListMeasurementValues) = Series(0, 50, 1, 50.2, 2, 50.4, 3, 50.3, 4, 50.1)
        ' Every step (0.2, 0.2, 0.1, 0.2) is within 0.5. So a run of at least three steps begins
        ' with the first pair, and its earlier item, index 0, is returned.
        Assert.Equal(0, cls_data.ErsterWertImStabilisierungsBereichInSec(dy_lst, 0, 0, 100, 0.5, 3).MeasurementIndex)
        ' A run shorter than the count gives Nothing.
        Assert.Null(cls_data.ErsterWertImStabilisierungsBereichInSec(dy_lst, 0, 0, 100, 0.5, 5))
    End Sub

    <Fact>
    Public Sub ListsCopyTimeZoneAndLogSettings()
        ' The alarms are read by file name with handle 0, as in the family-call test.
        Dim dy_alarms As List(Of cls_ListAlarmValues) = m_clsData.cDXADVGetAlarmInfoEx(0, Recording("boiler.DAD"), False)
        Dim dy_clone As List(Of cls_ListAlarmValues) = cls_data.CloneAlarmValues(dy_alarms).ToList
        Dim dy_copy As List(Of cls_ListAlarmValues) = m_clsData.CopyList(dy_alarms)
        For Each dy_other In {dy_clone, dy_copy}
            ' Both copies must keep the order and content, compared here as type plus channel
            ' number.
            Assert.Equal(dy_alarms.Select(Function(a) a.sAlarmType & a.lAlarmChannelNo), dy_other.Select(Function(a) a.sAlarmType & a.lAlarmChannelNo))
            ' NotSame shows that each copy holds new item objects, not references to the
            ' originals.
            Assert.NotSame(dy_alarms(0), dy_other(0))
        Next

        Dim dy_zone As TimeZone = TimeZone.CurrentTimeZone
        Dim iOffset, iDelta As Integer, dtZone As TimeZone = Nothing, bActive, bSet As Boolean, sName As String = "", dtStart, dtEnd As Date
        ' A return of 0 means the details were read.
        Assert.Equal(0, m_clsData.GetPCTimeZoneDetails(Date.Now, iOffset, dtZone, bActive, sName, dtStart, dtEnd, iDelta, bSet))
        ' The offset is the negated UTC offset in minutes: a zone two hours ahead of UTC reports
        ' -120.
        Assert.Equal(Of Object)({-CInt(dy_zone.GetUtcOffset(Date.Now).TotalMinutes), dy_zone.StandardName}, {iOffset, sName})

        ' Errors are logged under the application name.
        Dim sOldName As String = m_clsData.ApplicationName
        m_clsData.ApplicationName = "norviza-tests"
        m_clsData.EventlogRate = 0
        ' A unique temp copy makes the file path in the log entry match only this run.
        Dim sCopy As String = Path.Combine(Path.GetTempPath(), "norviza-" & System.Guid.NewGuid.ToString("N") & ".DAD")
        File.Copy(Recording("boiler.DAD"), sCopy)
        Dim iCount As Integer, sChannel As String = "9", dY As Double() = Nothing, sX As String() = Nothing
        ' Channel "9" does not exist in the file, so this call fails and writes an event-log
        ' entry.
        Assert.Equal(1, m_clsData.cfkt_GetMeasDataEx(sCopy, iCount, sChannel, dY, sX))
        File.Delete(sCopy)
        m_clsData.ApplicationName = sOldName
        m_clsData.EventlogRate = -1
        ' The log folder is the part of MONO_EVENTLOG_TYPE after "local:", where Mono's local
        ' event log writes its .log files.
        Dim sFolder As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE").Substring("local:".Length)
        ' All log files, including those in subfolders, are searched for an entry with this source
        ' that names the copied path.
        Assert.Contains(Directory.GetFiles(sFolder, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)),
                        Function(s) s.Contains("Source: norviza-tests") AndAlso s.Contains(sCopy))
    End Sub

    <Fact>
    Public Sub PleaseWaitAndTextHelpers()
        ' The form appears on another thread some time after this call returns, which is why the
        ' lookup below waits.
        m_clsData.cPleaseWait()
        ' Only a visible frm_waiting counts, so a form still being created is not picked up.
        Dim fForm = Function() Application.OpenForms.OfType(Of frm_waiting).FirstOrDefault(Function(f) f.Visible)
        Assert.True(WaitFor(Function() fForm() IsNot Nothing))
        Dim dy_frm As frm_waiting = fForm()
        m_clsData.cPleaseWaitStatus("reading boiler.DAD")
        Assert.Equal("reading boiler.DAD", dy_frm.lbl_status.Text)
        m_clsData.cPleaseWaitClose()
        ' Closing must dispose the form, not just hide it.
        Assert.True(WaitFor(Function() dy_frm.IsDisposed))
        ' A second please-wait on the same cls_data shows a fresh form.
        m_clsData.cPleaseWait()
        Assert.True(WaitFor(Function() fForm() IsNot Nothing))
        ' NotSame proves the second please-wait made a new form instead of showing the disposed
        ' one again.
        Assert.NotSame(dy_frm, fForm())
        m_clsData.cPleaseWaitClose()

        ' With True, only the listed characters are kept, so "CH-12" becomes "12".
        Assert.Equal("12", m_clsData.cfkt_StrFilter("CH-12", "0123456789", True))
        ' Everything from the first null character on is dropped.
        Assert.Equal("Unit A", m_clsData.cfkt_TrimNull("Unit A" & vbNullChar & "xx"))
        ' The expected results are 100 for (2000, 4, 0, 0, 4000) and 0.1 for (0, 1, -3, -100,
        ' 100), compared to 6 decimal places.
        Assert.Equal(100.0, m_clsData.cfkt_logvalue(2000, 4, 0, 0.0, 4000.0), 6)
        Assert.Equal(0.1, m_clsData.cfkt_logvalue(0, 1, -3, -100.0, 100.0), 6)
    End Sub

    <Fact>
    Public Sub PleaseWaitClosesRightAwayTakesStatusOnItsThreadAndAfterAUserClose()
        ' Closed before the splash thread has made the form's window.
        m_clsData.cPleaseWait()
        ' The close comes before the form's thread has made its window. Afterwards no frm_waiting
        ' may remain open.
        m_clsData.cPleaseWaitClose()
        Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of frm_waiting).Any()))
        ' The status is set on the thread that owns the form.
        m_clsData.cPleaseWait()
        Dim fForm = Function() Application.OpenForms.OfType(Of frm_waiting).FirstOrDefault(Function(f) f.Visible)
        Assert.True(WaitFor(Function() fForm() IsNot Nothing))
        Dim dy_frm As frm_waiting = fForm()
        Dim dy_bCheck As Boolean = Control.CheckForIllegalCrossThreadCalls
        ' With this check on, touching the form's label from the test thread would throw
        ' InvalidOperationException. cPleaseWaitStatus must therefore marshal the update to the
        ' form's thread. The setting is process-wide, so it is restored in Finally.
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            m_clsData.cPleaseWaitStatus("reading kiln.DDS")
        Finally
            Control.CheckForIllegalCrossThreadCalls = dy_bCheck
        End Try
        Assert.Equal("reading kiln.DDS", dy_frm.lbl_status.Text)
        ' The user closes the form ([ X ]) before the caller does.
        dy_frm.Invoke(New MethodInvoker(AddressOf dy_frm.Close))
        Assert.True(WaitFor(Function() dy_frm.IsDisposed))
        ' After the form has been closed by the user, both calls must still complete without
        ' throwing.
        m_clsData.cPleaseWaitStatus("done")
        m_clsData.cPleaseWaitClose()
    End Sub

End Class
