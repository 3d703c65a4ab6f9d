Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The DX reader on the made-up recording stubs/recordings/kiln.DDS (through the DX stand-in):
''' channels 1 (short, 1 decimal), 2 (long, 2 decimals), 3 (short, log kind 5) and the math
''' channel 31 (short, log kind 3 over 0..3000.0 and decades 0..3), six rows of min:max pairs 2 s
''' apart from 2024-02-12 14:05:10.250 (recorder second 1707746710).
''' </summary>
Public Class DXTests

    ''' <summary>
    ''' The recording is resolved under the test output folder, so it must be copied there with the
    ''' build. Every test in this class reads the same file and none writes it.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "kiln.DDS")

    Public Sub New()
        ' The invariant culture fixes how the readers format decimals and dates, so the expected
        ' strings (month/day/year, dot decimals) hold on any machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FileInfoListsTheHeaderWithTheBatchAndReturnsItsFields()
        ' The ListBox receives the header lines. Each item is a label, a tab and the value.
        Dim dy_lst As New ListBox
        ' Besides filling the list, the reader returns a two-column table of field name and value,
        ' cast here from Object.
        Dim dy_ar As String(,) = CType(DllDXFileAccess.fkt_ReadDXFileInfo(m_sFile, dy_lst), String(,))
        Assert.Equal({"File Type: " & vbTab & "Display data", "Device Type: " & vbTab & "DX106", "Serial No: " & vbTab & "12A345678", "File Message: " & vbTab & "Kiln run",
                      "Meas. Ch. Count: " & vbTab & "3", "Math Ch. Count: " & vbTab & "1", "Ext. Ch. Count: " & vbTab & "0", "Sampling Int.: " & vbTab & "2000",
                      "Data Count: " & vbTab & "6", "Start Time: " & vbTab & "02/12/2024 14:05:10.250", "End Time: " & vbTab & "02/12/2024 14:05:20.250",
                      "Trigger: " & vbTab & "02/12/2024 14:05:14.250", "Time Correct.: " & vbTab & "1", "Started by: " & vbTab & "[REMOTE] Weber",
                      "Stopped by: " & vbTab & "[KEY] Klein", "Group Name: " & vbTab & "Kiln - Gas", "Alarm Num.: " & vbTab & "3", "Event Num.: " & vbTab & "3",
                      "Batch Name: " & vbTab & "Charge 12", "Lot No.: " & vbTab & "7"}, dy_lst.Items.Cast(Of String))
        ' Row 11 holds the start time without milliseconds and row 21 the lot number. The table
        ' therefore carries fields that the list only shows combined or not at all.
        Assert.Equal({"sStartTimeEasy", "14:05:10", "lBatchNo", "7"}, {dy_ar(11, 0), dy_ar(11, 1), dy_ar(21, 0), dy_ar(21, 1)})

        ' s and l are throwaway sinks for the outputs this test does not check. VB lets one
        ' variable take several ByRef arguments, and the last write wins.
        Dim s As String = "", sTriggerDate As String = "", sTriggerTime As String = "", sStartingCond As String = "", sDividingCond As String = "", sApplication As String = ""
        Dim sSupervisor As String = "", sManager As String = "", sCommentUser As String = "", sCommentTime As String = "", sC1 As String = "", sC2 As String = "", sC3 As String = "", sEndTimeEasy As String = ""
        Dim l, lCRCStatus, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lBlockNum, lAlarmON, lAlarmLevels, lBatchFlag As Integer
        ' DXGetInfo hands every header field back through ByRef arguments in a fixed order, so
        ' adding or moving one parameter shifts all later positions.
        DllDXFileAccess.DXGetInfo(m_sFile, lCRCStatus, s, s, s, s, l, l, l, l, s, s, s, s, s, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, s, s, s, s, sStartingCond, sDividingCond,
                                  lGroupNum, lChInGrpNum, s, l, l, lBlockNum, lAlarmON, lAlarmLevels, lBatchFlag, sApplication, sSupervisor, sManager, s, l, sCommentUser, sCommentTime,
                                  sC1, sC2, sC3, s, sEndTimeEasy)
        ' The trigger splits into a date and a time with milliseconds. The comment time has whole
        ' seconds, and the easy end time has no date.
        Assert.Equal({"02/12/2024", "14:05:14.250", "2", "1", "Sintering", "Becker", "Vogel", "Weber", "02/12/2024 14:05:10", "Charge loaded", "Temp ok", "Done", "14:05:20"},
                     {sTriggerDate, sTriggerTime, sStartingCond, sDividingCond, sApplication, sSupervisor, sManager, sCommentUser, sCommentTime, sC1, sC2, sC3, sEndTimeEasy})
        ' A CRC status of 0 is what this recording yields. The other values are counts and flags
        ' read straight from the header.
        Assert.Equal({0, 2, 3, 2, 3, 1, 3, 4, 1}, {lCRCStatus, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lBlockNum, lAlarmON, lAlarmLevels, lBatchFlag})

        ' cls_data sends files of unknown extensions here: one the library cannot open gives the error answer.
        Dim dy_err As New ListBox
        ' A file the library cannot open gives Nothing rather than an exception.
        Assert.Null(DllDXFileAccess.fkt_ReadDXFileInfo(Path.Combine(Path.GetTempPath(), "norviza-missing.xyz"), dy_err))
        ' The error is reported as the first list item, prefixed with the method name so the
        ' caller can tell which reader failed.
        Assert.StartsWith("DllDXFileAccess.fkt_ReadDXFileInfo", CStr(dy_err.Items(0)))
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' Seeding ti_3 proves the reader clears tags the file has no value for: with only two
        ' groups, the third group tag must come back empty.
        mod_globalvariable.ti_3 = "left over"
        ' DXGetFileElements writes the shared ti_ report tags in mod_globalvariable as a side
        ' effect, and also returns them as a name/value table.
        Dim dy_ar As String(,) = CType(DllDXFileAccess.DXGetFileElements(m_sFile), String(,))
        ' ti_1 and ti_2 are the two group names that the header list joined as "Kiln - Gas".
        Assert.Equal({"Kiln run", "DX106", "12A345678", "3", "Kiln", "Gas", ""}, {ti_F, ti_R, ti_S, ti_C, ti_1, ti_2, ti_3})
        ' The date and time tags come from the start time, each zero-padded. Milliseconds are
        ' dropped, so 10.250 gives "10".
        Assert.Equal({"12", "02", "24", "2024", "14", "05", "10"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' The lot number 7 is padded to widths 1 to 4, giving "7", "07", "007" and "0007".
        Assert.Equal({"Charge 12", "7", "07", "007", "0007", "Charge loaded", "Temp ok", "Done"}, {ti_B, ti_L, ti_LL, ti_LLL, ti_LLLL, ti_C1, ti_C2, ti_C3})
        ' Table rows do not follow the order of the asserted tags: row 1 is the batch name and row
        ' 55 the device type.
        Assert.Equal({"ti_B", "Charge 12"}, {dy_ar(1, 0), dy_ar(1, 1)})
        Assert.Equal({"ti_R", "DX106"}, {dy_ar(55, 0), dy_ar(55, 1)})
    End Sub

    <Fact>
    Public Sub ChannelInfoOfOneChannelAndOfAll()
        Dim iChannelNo As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lyAxis, llinScl, llogMin, llogMax As Integer, dMin, dMax As Double
        ' The index 2 is zero-based in the channel list, so it selects the third channel, numbered
        ' 3.
        DllDXFileAccess.DXGetChDataInfo(m_sFile, 2, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax)
        ' CH03 has no tag: the name stands in.
        Assert.Equal(Of Object)({3S, "CH03", "CH03", "mbar", 0, 0, 16711680, -2000.0, 2000.0, 1, 5, -2, 2},
                                {iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax})

        ' The list form returns one entry per channel, measured channels first and the math
        ' channel last.
        Dim dy_lst As List(Of cls_ListChannelInfo) = DllDXFileAccess.DXGetChDataInfoEx(0, m_sFile)
        Assert.Equal({1, 2, 3, 31}, dy_lst.Select(Function(c) c.iChannelNo))
        ' iChannelType separates measured channels (0) from math channels (1).
        Assert.Equal({0, 0, 0, 1}, dy_lst.Select(Function(c) c.iChannelType))
        Dim dy_c As cls_ListChannelInfo = dy_lst(1)
        ' Index 1 is channel 2: data type 1 matches the long channel and decimal point 2 its two
        ' decimals. Its tag fills both the tag and the tag comment.
        Assert.Equal(Of Object)({"CH02", "PI102", "PI102", "hPa", 1, 2, 0.0, 200000.0, 0}, {dy_c.sChannelName, dy_c.sChannelTag, dy_c.sChannelTagComment, dy_c.sChannelUnit, dy_c.iChannelDataType, dy_c.iChannelDecPoint, dy_c.dChannelMin, dy_c.dChannelMax, dy_c.iChannellinScl})
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArraysAndStepsTheTimes()
        ' The array form works on caller-sized arrays. Row 0 of the data arrays carries each
        ' column's channel number and rows 1..6 the samples, while the time arrays are indexed
        ' from 0.
        Dim iValidNum As Integer = 6
        ' Column k of the data arrays belongs to sChIndex(k). The blank ends pad positions 0 and 5
        ' so the four channels sit in columns 1 to 4.
        Dim sChIndex As String() = {"", "1", "2", "3", "31", ""}
        ' Decimal points are given per column by the caller rather than read from the file, so
        ' they must agree with the channel info.
        Dim iDecPoint As Integer() = {0, 1, 2, 0, 1}
        Dim sDate(iValidNum) As String, sTime(iValidNum) As String, sTimeEasy(iValidNum) As String, sTimeMsec(iValidNum) As String
        Dim dDatamin(iValidNum, 4) As Double, dDatamax(iValidNum, 4) As Double
        ' 14:05:10.250 as milliseconds of the day, the date, 2 s steps
        sTime(0) = "50710250"
        sTimeEasy(0) = "02/12/2024"
        sTimeMsec(0) = "2000"
        ' The three seeded entries are inputs only. The call overwrites every time entry with
        ' stepped values, adding 2000 ms per row.
        DllDXFileAccess.DXGetMeasData(m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax)
        ' The last row is the start plus 5 × 2 s = 14:05:20.250, matching the end time in the
        ' header.
        Assert.Equal({"14:05:10.250", "14:05:12.250", "14:05:14.250", "14:05:16.250", "14:05:18.250", "14:05:20.250"}, sTime.Take(6))
        ' Each row also gets its date, its time to the second and its millisecond part as separate
        ' strings.
        Assert.Equal({"02/12/2024", "14:05:14", "250"}, {sDate(2), sTimeEasy(2), sTimeMsec(2)})
        ' This helper reads one column from row 0 to row 6, rounded to six places to hide
        ' floating-point noise from the scaling.
        Dim fColumn = Function(dData As Double(,), iPos As Integer) Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dData(k, iPos), 6))
        ' Row 0 of column 1 is the channel number 1; the remaining rows are the minima with one
        ' decimal.
        Assert.Equal({1.0, 20, 21, 22.2, 21.9, 20.5, 19.8}, fColumn(dDatamin, 1))
        Assert.Equal({1.0, 20.4, 21.5, 23, 22.1, 20.9, 19.9}, fColumn(dDatamax, 1))
        ' With two decimals the long channel keeps values such as 1013.5.
        Assert.Equal({2.0, 1013.5, 1013.8, 1014, 1014.2, 1014.4, 1014.6}, fColumn(dDatamax, 2))
        ' kind 5: 10 ^ (raw / 1000)
        Assert.Equal({3.0, 10, 0.1, 1, 100, 10, 1}, fColumn(dDatamin, 3))
        ' kind 3 stays linear here (the caller scales it with fkt_logvalue)
        Assert.Equal({31.0, 100, 200, 300, 0, 200, 100}, fColumn(dDatamin, 4))
    End Sub

    <Fact>
    Public Sub MeasDataExListsScaledValuesFiltersChannelsAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' With both filters Nothing every channel is read, and the final False turns off the row
        ' masking tested below. The four ByRef arrays come back allocated, with one entry per row.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DllDXFileAccess.DXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        ' 24 = 4 channels × 6 rows, one entry each.
        Assert.Equal(24, dy_lst.Count)
        ' Entries run channel by channel, so index 2 is the third row of channel 1.
        Dim dy_v As cls_ListMeasurementValues = dy_lst(2)
        ' ChannelIndex is the zero-based position in the channel list. lTimeInSec is 1707746710 +
        ' 2 × 2 s, and lTimeInMSec holds only the millisecond part, 250.
        Assert.Equal(Of Object)({1, 0, 22.2, 23.0, 1, 1, "02/12/2024", "02/12/2024 14:05:14", "14:05:14.250", "14:05:14", "250", 1707746714L, 250L, 2, "CH01", "TI101", "degC"},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.ValueMax, dy_v.AlarmStatus, dy_v.DecPoint, dy_v.sDate, dy_v.sDateTime, dy_v.sTime, dy_v.sTimeEasy,
                                 dy_v.sTimeMsec, dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.MeasurementIndex, dy_v.sChannelName, dy_v.sChannelTAG, dy_v.sChannelUnit})
        ' dtDateTime drops the milliseconds.
        Assert.Equal(New Date(2024, 2, 12, 14, 5, 14), dy_v.dtDateTime)
        Dim fValues = Function(iChannel As Integer, bMax As Boolean) dy_lst.Where(Function(v) v.Channel = iChannel).Select(Function(v) Math.Round(If(bMax, v.ValueMax, v.ValueMin), 6))
        Assert.Equal({1013.0, 1013.2, 1013.4, 1013.6, 1013.8, 1014}, fValues(2, False))
        ' kind 5: 10 ^ (raw / 1000); kind 3: raw / 10 of 0..3000.0 over the decades 0..3
        Assert.Equal({10.0, 0.1, 1, 100, 10, 1}, fValues(3, False))
        ' 100.0 is 1/30 of the 0..3000.0 span; times 3 decades that is 0.1, and 10^0.1 = 1.258925.
        ' Likewise 200.0 gives 10^0.2 and 0 gives 10^0 = 1.
        Assert.Equal({1.258925, 1.584893, 1.995262, 1, 1.584893, 1.258925}, fValues(31, False))
        Assert.Equal({1.258925, 1.995262, 1.995262, 1.258925, 1.584893, 1.584893}, fValues(31, True))
        ' The caller's time array is refilled by the call, one entry per row.
        Assert.Equal({"14:05:10.250", "14:05:12.250", "14:05:14.250", "14:05:16.250", "14:05:18.250", "14:05:20.250"}, sTime)

        ' The include list keeps only channels 2 and 31.
        Dim dy_include As List(Of cls_ListMeasurementValues) = DllDXFileAccess.DXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2", "31"}, Nothing, False)
        ' This call passes an include list of just channel 2, but the exclude list decides,
        ' leaving channels 2 and 31 again.
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DllDXFileAccess.DXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, {"1", "3"}, False)
        For Each dy_sel As List(Of cls_ListMeasurementValues) In {dy_include, dy_exclude}
            ' ChannelIndex keeps the position in the full list (2 becomes 1, 31 becomes 3) even
            ' when other channels are filtered out.
            Assert.Equal({"2:1:1013", "31:3:1.258925"}, dy_sel.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & Math.Round(v.ValueMin, 6)))
            ' 12 = 2 channels × 6 rows.
            Assert.Equal(12, dy_sel.Count)
        Next
        ' With the last argument left at its default, the first and last rows are masked.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DllDXFileAccess.DXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing)
        ' Masked rows carry "DEMO" in place of the date.
        Assert.Equal({"DEMO", "02/12/2024", "02/12/2024", "02/12/2024", "02/12/2024", "DEMO"}, dy_demo.Select(Function(v) v.sDate))
        ' Masked rows also carry 0 as their value, while the middle rows keep their real values.
        Assert.Equal({0, 21, 22.2, 21.9, 20.5, 0}, dy_demo.Select(Function(v) Math.Round(v.ValueMin, 6)))
        ' The mask reaches the caller's time array as well, but only for the masked rows.
        Assert.Equal({"DEMO", "14:05:12.250"}, sTime.Take(2))
    End Sub

    <Fact>
    Public Sub EventsSingleAndListWithTheirEntryKinds()
        Dim dy_lst As List(Of cls_ListEvents) = DllDXFileAccess.DXGetEventInfoEx(0, m_sFile)
        Dim dy_e As cls_ListEvents = dy_lst(0)
        ' EventNo counts list entries from 0, while lEventScanNo points at a sample row: scan 1 is
        ' start + 2 s = 14:05:12. lTimeInMSec here is the full time in milliseconds (seconds ×
        ' 1000 + 250), unlike on measurement entries. The act time equals the header trigger.
        Assert.Equal(Of Object)({0, 1, 1, "Door open", "Weber", 1, "02/12/2024", "14:05:12", "14:05:12.250", 1707746712L, 1707746712250L, "02/12/2024", "14:05:14.250", "ALL"},
                                {dy_e.EventNo, dy_e.lEventScanNo, dy_e.lEventMessageNo, dy_e.sEventStr, dy_e.sEventUser, dy_e.lEventUserInfo, dy_e.sEventDate, dy_e.sEventTime, dy_e.sEventTimeWithMsec, dy_e.lTimeInSec, dy_e.lTimeInMSec, dy_e.sEventActDate, dy_e.sEventActTime, dy_e.sEventGroupName})
        ' Entry kinds are mapped to text, and a kind without text gives "unknown".
        Assert.Equal({"Key entry", "Communication entry", "unknown"}, dy_lst.Select(Function(e) e.sEventActDataType))

        Dim lScanNo, lMessageNo, lUserInfo As Integer, sDate As String = "", sTime As String = "", sDataType As String = "", sStr As String = "", sUser As String = ""
        ' Index 2 is the third event. Scan 4 is start + 4 × 2 s = 14:05:18.
        DllDXFileAccess.DXGetEventInfo(m_sFile, 2, lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser)
        Assert.Equal(Of Object)({4, "02/12/2024", "14:05:18", "unknown", 6, 9, "Stop", "Klein"}, {lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser})
    End Sub

    <Fact>
    Public Sub AlarmsSingleAndListWithStartEndAndTypes()
        ' False again disables the DEMO masking.
        Dim dy_lst As List(Of cls_ListAlarmValues) = DllDXFileAccess.DXGetAlarmInfoEx(0, m_sFile, False)
        Dim dy_a As cls_ListAlarmValues = dy_lst(0)
        ' Start number 1 and end number 3 are sample rows, so they fall at start + 2 s and start +
        ' 6 s. The start in seconds is 1707746710 + 2.
        Assert.Equal(Of Object)({"CH01", 1, 1, 1, "02/12/2024", "14:05:12", "14:05:12.250", 1707746712L, 3, "02/12/2024", "14:05:16", "14:05:16.250", 1707746716L, "Absolute value High", "H"},
                                {dy_a.sAlarmChannelName, dy_a.lAlarmChannelNo, dy_a.lAlarmLevel, dy_a.lAlarmStartNo, dy_a.sAlarmStartDate, dy_a.sAlarmStartTime, dy_a.sAlarmStartTimeWithMsec, dy_a.lAlarmStartTimeInSec,
                                 dy_a.lAlarmEndNo, dy_a.sAlarmEndDate, dy_a.sAlarmEndTime, dy_a.sAlarmEndTimeWithMsec, dy_a.lAlarmEndTimeInSec, dy_a.sAlarmType, dy_a.sAlarmTypeShort})
        Assert.Equal({1, 3, 31}, dy_lst.Select(Function(a) a.lAlarmChannelNo))
        ' Each alarm type also has a short form, such as "rH" for a rate-of-change high alarm.
        Assert.Equal({"H", "L", "rH"}, dy_lst.Select(Function(a) a.sAlarmTypeShort))
        Assert.Equal({1, 2, 3}, dy_lst.Select(Function(a) a.lAlarmLevel))
        ' With the default masking, only the first alarm's channel name is replaced by "DEMO".
        Assert.Equal({"DEMO", "CH03", "CH31"}, DllDXFileAccess.DXGetAlarmInfoEx(0, m_sFile).Select(Function(a) a.sAlarmChannelName))

        Dim lChannelNo, lStartNo, lEndNo, lLevel As Integer, sStartDate As String = "", sStartTime As String = "", sEndDate As String = "", sEndTime As String = "", sType As String = ""
        ' Index 2 is the third alarm: start row 3 is 14:05:16.250 and end row 5 is 14:05:20.250.
        ' The single form gives times with milliseconds.
        DllDXFileAccess.DXGetAlarmInfo(m_sFile, 2, lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, lLevel)
        Assert.Equal(Of Object)({31, 3, "02/12/2024", "14:05:16.250", 5, "02/12/2024", "14:05:20.250", "Rate of change High", 3},
                                {lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, lLevel})
    End Sub

    <Fact>
    Public Sub GroupsListTheirChannelNumbers()
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        ' Groups come back as three parallel arrays that the call allocates.
        DllDXFileAccess.DXGetGroupInfo(0, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        Assert.Equal({"Kiln", "Gas"}, arGroupName)
        Assert.Equal({3, 1}, arGroupChannelCount)
        ' Each group's channel numbers form a comma-terminated list, and the counts match the
        ' number of entries.
        Assert.Equal({"1,2,3,", "31,"}, arGroupChannel)
    End Sub

End Class
