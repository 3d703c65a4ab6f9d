Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The DXADV reader on the made-up recording stubs/recordings/boiler.DAD (through the DXADV
''' stand-in): channels 1 (short, 1 decimal), 2 (long, 2 decimals), 3 (short, log kind 4) and the
''' math channel 31 (short, log kind 3 over 0..4000 and decades 0..4), six rows of min:max pairs
''' 1.5 s apart from 2024-05-06 08:30:00.500 (recorder second 1714984200). dryer.DAD: CH01,
''' CH02 (log kind 3 over -100.0..100.0 and decades -3..1) and "Line 2024 TC05", four rows from
''' 2024-06-03 10:00:00, the last 4 s after the third.
''' </summary>
Public Class DXADVTests

    ''' <summary>
    ''' Both paths resolve against the test assembly's base directory, so the recordings folder must
    ''' be copied next to the built tests; a relative path would instead depend on the runner's
    ''' working directory.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "boiler.DAD")
    Private ReadOnly m_sDryer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "dryer.DAD")

    Public Sub New()
        ' xUnit builds a new instance of the class for each test, so every test starts on the
        ' invariant culture; the expected strings rely on it for month/day/year dates and "." as
        ' the decimal separator.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' The handle the stand-in gives the next file opened, its lowest free one: a file that a
    ''' reader left open shows as a higher handle.
    ''' </summary>
    Private Function NextHandle() As Integer
        Dim iHandle As Integer
        ' Opening and at once closing the same file leaves the pool of handles as it was, so two
        ' calls in a row return the same number unless a call made between them kept a file open.
        DllDXADVFileAccess.DllDXADVOpenReadFile(m_sFile, iHandle)
        NextHandle = iHandle
        DllDXADVFileAccess.DllDXADVCloseFile(iHandle)
    End Function

    <Fact>
    Public Sub FileInfoListsTheHeaderAndReturnsItsFields()
        ' The ListBox is never shown; it only collects the lines the reader adds, so no form or
        ' message loop is needed.
        Dim dy_lst As New ListBox
        ' The reader returns Object; the cast exposes a two-column table with the field name in
        ' column 0 and its text in column 1, as row 10 shows.
        Dim dy_ar As String(,) = CType(DllDXADVFileAccess.fkt_ReadDXADVFileInfo(m_sFile, dy_lst), String(,))
        ' Take(6) fixes the order of the first six lines only; the lines after them are checked
        ' with Contains, so their order may change without failing this test.
        Assert.Equal({"File Type: " & vbTab & "Display data", "Device Type: " & vbTab & "DX1006", "Serial No: " & vbTab & "S5A704321",
                      "File Message: " & vbTab & "Boiler test", "Meas. Ch. Count: " & vbTab & "3", "Math Ch. Count: " & vbTab & "1"}, dy_lst.Items.Cast(Of String).Take(6))
        Assert.Contains("Start Time: " & vbTab & "05/06/2024 08:30:00.500", dy_lst.Items.Cast(Of String))
        Assert.Contains("Trigger: " & vbTab & "05/06/2024 08:30:02.000", dy_lst.Items.Cast(Of String))
        ' A start or stop action code that has no text in the reader's table comes out as a
        ' bracketed UNKNOWN tag carrying the code, followed by the user name.
        Assert.Contains("Stopped by: " & vbTab & "[UNKNOWN-6] Admin", dy_lst.Items.Cast(Of String))
        Assert.Contains("Group Name: " & vbTab & "Boiler - Vacuum", dy_lst.Items.Cast(Of String))
        ' Six samples 1.5 s apart from 08:30:00.500 end at 00.500 + 5 × 1.5 s = 08:30:08.000; the
        ' table keeps the milliseconds here.
        Assert.Equal({"sEndTime", "05/06/2024 08:30:08.000"}, {dy_ar(10, 0), dy_ar(10, 1)})
        ' The rows are found by fixed index: row 7 is the interval in ms (1500) and row 8 the
        ' sample count (6). Inserting a row in the reader's table shifts every index used here.
        Assert.Equal({"1500", "6", "2", "[KEY] Miller", "6", "4", "2", "2"}, {dy_ar(7, 1), dy_ar(8, 1), dy_ar(14, 1), dy_ar(15, 1), dy_ar(18, 1), dy_ar(19, 1), dy_ar(20, 1), dy_ar(21, 1)})

        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = ""
        Dim sSampleRate As String = "", sTimeCorrect As String = "", sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = ""
        Dim sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = "", sStartingCond As String = "", sDividingCond As String = ""
        Dim sGroupName As String = "", sStartDate As String = "", sStartTimeMsec As String = "", sStartTimeEasy As String = "", sEndTimeEasy As String = ""
        Dim lCRCStatus, lMeas, lMath, lExt, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lLogNum, lSignatureNum As Integer
        ' A handle of 0 makes the reader open the file by its path. Every other argument is an
        ' output that the call overwrites.
        DllDXADVFileAccess.DXADVGetInfo(0, m_sFile, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeas, lMath, lExt, lValid, sStartTime, sEndTime, sSampleRate,
                                        sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy,
                                        sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels,
                                        sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, lLogNum, lSignatureNum)
        ' Start and end "easy" times drop the milliseconds, while the trigger time keeps them; the
        ' started-by field is split into its action tag and the user name.
        Assert.Equal({"05/06/2024", "08:30:00.500", "08:30:00", "08:30:08", "05/06/2024", "08:30:02.000", "Miller", "[KEY]", "Admin", "1", "2"},
                     {sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, sTriggerDate, sTriggerTime, sStartUser, sStartedBy, sStopUser, sStartingCond, sDividingCond})
        ' lValid (6) matches the six rows, and lMeas 3 plus lMath 1 match channels 1 to 3 and 31.
        Assert.Equal({0, 3, 1, 0, 6, 1, 2, 2, 2, 6, 4, 1, 3, 4, 2, 2},
                     {lCRCStatus, lMeas, lMath, lExt, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lLogNum, lSignatureNum})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' ti_3 is pre-filled so the assert proves the reader clears a tag the file has no value
        ' for (the recording has two groups) instead of leaving an earlier value in the shared
        ' global.
        mod_globalvariable.ti_3 = "left over"
        ' Besides returning its table, the call writes the module-level ti_ tags that the asserts
        ' below read directly.
        Dim dy_ar As String(,) = CType(DllDXADVFileAccess.DXADVGetFileElements(0, m_sFile), String(,))
        Assert.Equal({"Boiler test", "DX1006", "S5A704321", "7", "Boiler", "Vacuum", ""}, {ti_F, ti_R, ti_S, ti_C, ti_1, ti_2, ti_3})
        ' The tags come from the start time; ti_SS is "00" because the .500 milliseconds are
        ' dropped, and ti_YY is the two-digit form of ti_YYYY.
        Assert.Equal({"06", "05", "24", "2024", "08", "30", "00"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' The lot number 42 is zero-padded to two, three and four digits for ti_LL, ti_LLL and
        ' ti_LLLL; ti_L and ti_LL agree because 42 already has two digits.
        Assert.Equal({"Lot A", "42", "42", "042", "0042", "Start of lot", "Pressure ok", "End of lot"}, {ti_B, ti_L, ti_LL, ti_LLL, ti_LLLL, ti_C1, ti_C2, ti_C3})
        ' Table rows are fixed positions too: row 1 holds ti_B and row 55 holds ti_R, each with
        ' the same value as the global.
        Assert.Equal({"ti_B", "Lot A"}, {dy_ar(1, 0), dy_ar(1, 1)})
        Assert.Equal({"ti_R", "DX1006"}, {dy_ar(55, 0), dy_ar(55, 1)})
    End Sub

    <Fact>
    Public Sub ChannelInfoOfOneChannelAndOfAll()
        Dim iChannelNo As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lyAxis, llinScl, llogMin, llogMax, lDataType As Integer, dMin, dMax As Double
        ' The index 2 is zero-based, so this reads the third channel, number 3: log kind 4 over
        ' the decades -3..3, whose range -3000..3000 fits the 10 ^ (raw / 1000) scaling used
        ' further down.
        DllDXADVFileAccess.DXADVGetChDataInfo(0, m_sFile, 2, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType)
        Assert.Equal(Of Object)({3S, "CH03", "VAC03", "mbar", 0, 0, 16711680, -3000.0, 3000.0, 1, 4, -3, 3, 0},
                                {iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType})
        ' A channel number beyond the short range is logged, and the file opened for it is closed.
        Dim iFree As Integer = NextHandle()
        ' iChannelNo still holds 3 from the call above, and the assert below finds it unchanged
        ' while sName was written, so the name is filled before the out-of-range number is
        ' rejected.
        DllDXADVFileAccess.DXADVGetChDataInfo(0, m_sDryer, 2, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType)
        ' Comparing with the handle taken before the call proves the reader released the dryer
        ' file even though the call failed.
        Assert.Equal(Of Object)({3S, "Line 2024 TC05", iFree}, {iChannelNo, sName, NextHandle()})

        ' The list form returns one entry per channel, with the measured channels first and the
        ' math channel after them; iChannelType 1 marks the math channel 31.
        Dim dy_lst As List(Of cls_ListChannelInfo) = DllDXADVFileAccess.DXADVGetChDataInfoEx(0, m_sFile)
        Assert.Equal({1, 2, 3, 31}, dy_lst.Select(Function(c) c.iChannelNo))
        Assert.Equal({0, 0, 0, 1}, dy_lst.Select(Function(c) c.iChannelType))
        Dim dy_c As cls_ListChannelInfo = dy_lst(1)
        ' Entry 1 is channel 2, read as a long (data type 1) with 2 decimals.
        Assert.Equal(Of Object)({"CH02", "PI202", "PI202", "bar", 1, 2, 0.0, 10000.0, 0}, {dy_c.sChannelName, dy_c.sChannelTag, dy_c.sChannelTagComment, dy_c.sChannelUnit, dy_c.iChannelDataType, dy_c.iChannelDecPoint, dy_c.dChannelMin, dy_c.dChannelMax, dy_c.iChannellinScl})
    End Sub

    <Fact>
    Public Sub MeasDataExListsEveryValueScaledWithItsChannelAndTime()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Nothing for both channel lists selects every channel, and False turns off the masking of
        ' the first and last rows that the default applies. The time arrays go in as Nothing and
        ' come back filled.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DllDXADVFileAccess.DXADVGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        ' 24 entries = 6 rows × 4 channels.
        Assert.Equal(24, dy_lst.Count)
        ' Entries run channel by channel, so entries 0..5 are channel 1 and entry 2 is its row 2,
        ' at 00.500 + 2 × 1.5 s = 08:30:03.500.
        Dim dy_v As cls_ListMeasurementValues = dy_lst(2)
        ' lTimeInSec is the recorder second 1714984200 plus 3 whole seconds, and lTimeInMSec holds
        ' only the 500 ms remainder.
        Assert.Equal(Of Object)({1, 0, 25.3, 26.0, 1, 1, "05/06/2024", "05/06/2024 08:30:03", "08:30:03.500", "08:30:03", "500", 1714984203L, 500L, 2, "CH01"},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.ValueMax, dy_v.AlarmStatus, dy_v.DecPoint, dy_v.sDate, dy_v.sDateTime, dy_v.sTime, dy_v.sTimeEasy, dy_v.sTimeMsec, dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.MeasurementIndex, dy_v.sChannelName})
        ' The tag comes from a fixed-width field and can carry trailing nulls or spaces, so it is
        ' trimmed before the comparison.
        Assert.Equal("TI201", dy_v.sChannelTAG.TrimEnd(vbNullChar, " "c))
        Assert.Equal(New Date(2024, 5, 6, 8, 30, 3), dy_v.dtDateTime)
        ' Rounding to 6 places absorbs floating-point error from the divisions and powers, so
        ' exact decimals can be compared.
        Dim fValues = Function(iChannel As Integer, bMax As Boolean) dy_lst.Where(Function(v) v.Channel = iChannel).Select(Function(v) Math.Round(If(bMax, v.ValueMax, v.ValueMin), 6))
        ' raw / 10 ^ decimals
        Assert.Equal({25.0, 25.1, 25.3, 24.8, 24.7, 24.6}, fValues(1, False))
        Assert.Equal({25.2, 25.5, 26.0, 24.9, 25.0, 24.6}, fValues(1, True))
        ' Channel 2 is a long with 2 decimals: a raw 12345 gives 12345 / 100 = 123.45.
        Assert.Equal({123.45, 123.5, 123.6, 123.7, 123.8, 123.9}, fValues(2, False))
        ' kind 4: 10 ^ (raw / 1000)
        Assert.Equal({10.0, 100, 0.1, 1, 10, 100}, fValues(3, False))
        Assert.Equal({10.0, 100, 1, 10, 100, 1000}, fValues(3, True))
        ' kind 3: raw / 4000 of the decades 0..4
        Assert.Equal({10.0, 100, 1000, 10, 1, 100}, fValues(31, False))
        Assert.Equal({100.0, 100, 1000, 1000, 10, 100}, fValues(31, True))
        ' The time arrays are ByRef outputs of the list call as well, stepping 1.5 s per row.
        Assert.Equal({"08:30:00.500", "08:30:02.000", "08:30:03.500", "08:30:05.000", "08:30:06.500", "08:30:08.000"}, sTime.Take(6))
        ' kind 3 with a decimal and a negative minimum: raw / 10 of -100.0..100.0 over the decades -3..1
        Dim dy_log As List(Of cls_ListMeasurementValues) = DllDXADVFileAccess.DXADVGetMeasDataEx(0, m_sDryer, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, Nothing, False)
        Assert.Equal({0.001, 0.1, 1, 10}, dy_log.Select(Function(v) Math.Round(v.ValueMin, 6)))
        ' The last two maxima are both 10, the top of the decade range, reached at raw / 10 = 100.
        Assert.Equal({0.1, 1, 10, 10}, dy_log.Select(Function(v) Math.Round(v.ValueMax, 6)))
    End Sub

    <Fact>
    Public Sub MeasDataExFiltersChannelsAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Naming channels 2 and 31, or leaving out 1 and 3, selects the same pair, so both lists
        ' must give identical entries.
        Dim dy_include As List(Of cls_ListMeasurementValues) = DllDXADVFileAccess.DXADVGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2", "31"}, Nothing, False)
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DllDXADVFileAccess.DXADVGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"1", "3"}, False)
        For Each dy_lst As List(Of cls_ListMeasurementValues) In {dy_include, dy_exclude}
            ' ChannelIndex keeps the channel's position in the file (31 is at 3), not its position
            ' in the filtered list.
            Assert.Equal({"2:1:123.45", "31:3:10"}, dy_lst.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & v.ValueMin))
            ' 12 entries = 6 rows × 2 channels.
            Assert.Equal(12, dy_lst.Count)
        Next
        ' A list that matches no channel gives no entries, and the file opened for it is closed.
        Dim iFree As Integer = NextHandle()
        ' Channel 9 is not in the recording, so nothing is returned.
        Assert.Empty(DllDXADVFileAccess.DXADVGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"9"}, Nothing, False))
        Assert.Equal(iFree, NextHandle())
        ' Leaving out the last argument turns masking on: the first and last rows come back with
        ' "DEMO" as their date and 0 as their values, and rows 1..4 are unchanged.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DllDXADVFileAccess.DXADVGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing)
        Assert.Equal({"DEMO", "05/06/2024", "05/06/2024", "05/06/2024", "05/06/2024", "DEMO"}, dy_demo.Select(Function(v) v.sDate))
        Assert.Equal({0, 25.1, 25.3, 24.8, 24.7, 0}, dy_demo.Select(Function(v) v.ValueMin))
        ' Row 1 lies at 00.500 + 1.5 s = 08:30:02.000; dtDateTime drops the milliseconds.
        Assert.Equal(New Date(2024, 5, 6, 8, 30, 2), dy_demo(1).dtDateTime)
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArraysScaledByFlag()
        Dim iValidNum As Integer = 6
        ' Blank entries at both ends line the channel numbers up with data columns 1..4, so column
        ' k belongs to sChIndex(k).
        Dim sChIndex As String() = {"", "1", "2", "3", "31", ""}
        ' iDecPoint, lChannelDataType and lLinearScaleFlag are indexed by the same column: channel
        ' 2 is a long with 2 decimals, channel 3 uses log kind 4 and channel 31 kind 3.
        Dim iDecPoint As Integer() = {0, 1, 2, 0, 0}, lChannelDataType As Integer() = {0, 0, 1, 0, 0}, lLinearScaleFlag As Integer() = {0, 0, 0, 4, 3}
        ' Sized to the samples: a time per sample, and a data row per sample after the channel row.
        Dim sDate(iValidNum - 1) As String, sTime(iValidNum - 1) As String, sTimeEasy(iValidNum - 1) As String, sTimeMsec(iValidNum - 1) As String
        ' Row 0 of each data array receives the channel number, as the asserts show, and rows
        ' 1..iValidNum receive the samples, hence iValidNum + 1 rows.
        Dim dDatamin(iValidNum, 4) As Double, dDatamax(iValidNum, 4) As Double, sDataAlarmStatus(iValidNum, 4) As String
        ' The start is given in milliseconds since midnight: 8 × 3600000 + 30 × 60000 + 500 =
        ' 30600500, that is 08:30:00.500.
        sTime(0) = "30600500"
        sTimeEasy(0) = "05/06/2024"
        ' The step between samples in ms; here it equals the recording's own 1.5 s, while the
        ' dryer test shows that the recorder's times take precedence.
        sTimeMsec(0) = "1500"
        Dim iFree As Integer = NextHandle()
        ' Through cls_data, as a caller reads it; the log values keep their fractions (0.1).
        Call New cls_data().cDXADVGetMeasData(0, m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lLinearScaleFlag)
        ' The same handle number as before means the reader closed the file again.
        Assert.Equal(iFree, NextHandle())
        ' The seeds in element 0 are replaced by formatted times for every sample.
        Assert.Equal({"08:30:00.500", "08:30:02.000", "08:30:03.500", "08:30:05.000", "08:30:06.500", "08:30:08.000"}, sTime)
        Assert.Equal({"05/06/2024", "08:30:03", "500"}, {sDate(2), sTimeEasy(2), sTimeMsec(2)})
        Dim fColumn = Function(dData As Double(,), iPos As Integer) Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dData(k, iPos), 6))
        Assert.Equal({1.0, 25.0, 25.1, 25.3, 24.8, 24.7, 24.6}, fColumn(dDatamin, 1))
        ' The maximum column of channel 2 is read as a long and divided by 10 ^ 2, giving 124.0
        ' upward.
        Assert.Equal({2.0, 124.0, 124.1, 124.2, 124.3, 124.4, 124.5}, fColumn(dDatamax, 2))
        ' Flag 4 applies 10 ^ (raw / 1000) in this call too, so 0.1 keeps its fraction.
        Assert.Equal({3.0, 10, 100, 0.1, 1, 10, 100}, fColumn(dDatamin, 3))
        Assert.Equal({3.0, 10, 100, 1, 10, 100, 1000}, fColumn(dDatamax, 3))
        ' Kind 3 stays raw here (the caller scales it with fkt_logvalue).
        Assert.Equal({31.0, 1000, 2000, 3000, 1000, 0, 2000}, fColumn(dDatamin, 4))
        ' The alarm status of channel 1 comes back as text for rows 1..4.
        Assert.Equal({"0", "1", "1", "0"}, Enumerable.Range(1, 4).Select(Function(k) sDataAlarmStatus(k, 1)))
    End Sub

    <Fact>
    Public Sub MeasDataTakesTheRecordersTimesAndLeavesTheArraysOfAFileItCannotRead()
        Dim iValidNum As Integer = 4
        Dim sChIndex As String() = {"", "1", "2", "202405", ""}
        ' Flag 3 on column 2 is left as raw; the other flags are 0 and scale linearly by the
        ' decimals.
        Dim iDecPoint As Integer() = {0, 1, 1, 0}, lChannelDataType As Integer() = {0, 0, 0, 1}, lLinearScaleFlag As Integer() = {0, 0, 3, 0}
        Dim sDate(iValidNum - 1) As String, sTime(iValidNum - 1) As String, sTimeEasy(iValidNum - 1) As String, sTimeMsec(iValidNum - 1) As String
        Dim dDatamin(iValidNum, 3) As Double, dDatamax(iValidNum, 3) As Double, sDataAlarmStatus(iValidNum, 3) As String
        ' The caller's start, 10:00:00.000, and 1 s steps
        sTime(0) = "36000000"
        sTimeEasy(0) = "06/03/2024"
        sTimeMsec(0) = "1000"
        ' For a path that cannot be opened the call returns without touching the arrays: sTime
        ' keeps only its seed, and no channel number is written to row 0.
        DllDXADVFileAccess.DXADVGetMeasData(0, m_sDryer & ".missing", sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lLinearScaleFlag)
        Assert.Equal({"36000000", Nothing, Nothing, Nothing}, sTime)
        Assert.Equal(0.0, dDatamin(0, 1))
        ' The last row comes 4 s after the third, as the recorder's times say.
        DllDXADVFileAccess.DXADVGetMeasData(0, m_sDryer, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lLinearScaleFlag)
        ' With a 1 s step the seeds would put the last row at 10:00:03; it lands at 10:00:06
        ' because the recorder's own times are used.
        Assert.Equal({"10:00:00.000", "10:00:01.000", "10:00:02.000", "10:00:06.000"}, sTime)
        Assert.Equal({"06/03/2024", "10:00:06", "000"}, {sDate(3), sTimeEasy(3), sTimeMsec(3)})
        ' Row 0 is channel 1, followed by its four samples scaled by 1 decimal.
        Assert.Equal({1.0, 50, 51, 52, 53}, Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dDatamin(k, 1), 6)))
    End Sub

    <Fact>
    Public Sub AlarmsSingleAndListWithTheirCodeTables()
        Dim dy_lst As List(Of cls_ListAlarmValues) = DllDXADVFileAccess.DXADVGetAlarmInfoEx(0, m_sFile, False)
        Dim dy_a As cls_ListAlarmValues = dy_lst(0)
        ' The first alarm begins and ends in the same second, 2 s after the recorder second
        ' 1714984200.
        Assert.Equal(Of Object)({"CH01", 1, 1, "05/06/2024", "08:30:02", "08:30:02.000", 1714984202L, "08:30:02", 1714984202L},
                                {dy_a.sAlarmChannelName, dy_a.lAlarmChannelNo, dy_a.lAlarmStartNo, dy_a.sAlarmStartDate, dy_a.sAlarmStartTime, dy_a.sAlarmStartTimeWithMsec, dy_a.lAlarmStartTimeInSec, dy_a.sAlarmEndTime, dy_a.lAlarmEndTimeInSec})
        Assert.Equal({1, 2, 1, 3, 31, 2}, dy_lst.Select(Function(a) a.lAlarmChannelNo))
        ' Codes the reader has no text for give an empty type and short type, level 0 and the
        ' action "UNKNOWN", as the last entry shows.
        Assert.Equal({"Absolute value High", "Absolute value Low", "Absolute value High", "Difference High", "Delay High", ""}, dy_lst.Select(Function(a) a.sAlarmType))
        Assert.Equal({"H", "L", "H", "dH", "tH", ""}, dy_lst.Select(Function(a) a.sAlarmTypeShort))
        Assert.Equal({1, 2, 1, 3, 1234, 0}, dy_lst.Select(Function(a) a.lAlarmLevel))
        Assert.Equal({"ON", "ACK", "OFF", "ON", "ON", "UNKNOWN"}, dy_lst.Select(Function(a) a.sAlarmAction))
        Assert.Equal({"DEMO", "ACK", "OFF", "ON", "ON", "DEMO"}, DllDXADVFileAccess.DXADVGetAlarmInfoEx(0, m_sFile).Select(Function(a) a.sAlarmAction))

        Dim lChannelNo, lStartNo, lLevel As Integer, sDate As String = "", sTime As String = "", sType As String = "", sTypeShort As String = "", sAction As String = ""
        ' Index 4 is zero-based and gives the fifth alarm. Its start row 4 lies at 00.500 + 4 ×
        ' 1.5 s = 08:30:06.500, and this single-alarm form returns that time with milliseconds.
        DllDXADVFileAccess.DXADVGetAlarmInfo(0, m_sFile, 4, lChannelNo, lStartNo, sDate, sTime, sType, sTypeShort, lLevel, sAction)
        Assert.Equal(Of Object)({31, 4, "05/06/2024", "08:30:06.500", "Delay High", "tH", 1234, "ON"}, {lChannelNo, lStartNo, sDate, sTime, sType, sTypeShort, lLevel, sAction})
    End Sub

    <Fact>
    Public Sub EventsSingleAndListWithTheirEntryTable()
        Dim dy_lst As List(Of cls_ListEvents) = DllDXADVFileAccess.DXADVGetEventInfoEx(0, m_sFile)
        Dim dy_e As cls_ListEvents = dy_lst(0)
        ' EventNo counts from 0, and scan number 2 maps to row 2 at 08:30:03.500; lTimeInMSec is
        ' 1714984203 × 1000 + 500.
        Assert.Equal(Of Object)({0, 2, 1, "Valve open", "Miller", 2, "05/06/2024", "08:30:03", "08:30:03.500", 1714984203L, 1714984203500L, "05/06/2024", "08:30:05.000", "ALL"},
                                {dy_e.EventNo, dy_e.lEventScanNo, dy_e.lEventMessageNo, dy_e.sEventStr, dy_e.sEventUser, dy_e.lEventUserInfo, dy_e.sEventDate, dy_e.sEventTime, dy_e.sEventTimeWithMsec, dy_e.lTimeInSec, dy_e.lTimeInMSec, dy_e.sEventActDate, dy_e.sEventActTime, dy_e.sEventGroupName})
        ' An entry code outside the table gives the lowercase text "unknown".
        Assert.Equal({"Remote entry", "Key entry", "Event entry", "unknown"}, dy_lst.Select(Function(e) e.sEventActDataType))

        Dim lScanNo, lMessageNo, lUserInfo As Integer, sDate As String = "", sTime As String = "", sDataType As String = "", sStr As String = "", sUser As String = "", sActDate As String = "", sActTime As String = ""
        ' Index 1 is the second event; sTime drops the milliseconds, while sActTime keeps them.
        DllDXADVFileAccess.DXADVGetEventInfo(0, m_sFile, 1, lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActDate, sActTime, "")
        Assert.Equal(Of Object)({4, "05/06/2024", "08:30:06", "Key entry", 5, 0, "Burner off", "Admin", "08:30:06.500"}, {lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActTime})
    End Sub

    <Fact>
    Public Sub BatchInfoGivesNameLotCommentsAndTexts()
        Dim lFlag, lNo As Integer, sName As String = "", sApp As String = "", sC1 As String = "", sC2 As String = "", sC3 As String = "", sStartAction As String = ""
        Dim sStartUser As String = "", sStopAction As String = "", sStopUser As String = "", sT1 As String = "", sT2 As String = "", sT3 As String = "", s As String = ""
        Dim sU1 As String = "", sTime1 As String = "", sU3 As String = "", sTime3 As String = ""
        ' The single variable s receives every output this test does not check, so only the last
        ' value written to it survives.
        Dim dy_lst As List(Of cls_ListBatchData) = DllDXADVFileAccess.DXADVGetBatchInfo(0, m_sFile, lFlag, sName, lNo, sApp, sC1, sC2, sC3, sStartAction, sStartUser, sStopAction, sStopUser,
                                                                                         sT1, sT2, sT3, s, s, s, s, s, sU1, sTime1, s, s, sU3, sTime3)
        ' A text slot with no entry comes back as "" (sT3).
        Assert.Equal(Of Object)({1, "Lot A", 42, "Application", "Start of lot", "Pressure ok", "End of lot", "[KEY]", "Miller", "[UNKNOWN-6]", "Admin", "Annealing", "Shift B", ""},
                                {lFlag, sName, lNo, sApp, sC1, sC2, sC3, sStartAction, sStartUser, sStopAction, sStopUser, sT1, sT2, sT3})
        ' The user times carry date and seconds, without milliseconds.
        Assert.Equal({"Miller", "05/06/2024 08:30:00", "Admin", "05/06/2024 08:30:08"}, {sU1, sTime1, sU3, sTime3})
        ' The list holds the three comment entries first, then the two text entries, whose comment
        ' number is 0.
        Assert.Equal({1, 2, 3, 0, 0}, dy_lst.Select(Function(b) b.lBatchCommentNo))
        Assert.Equal(Of Object)({"05/06/2024", "08:30:03", 1714984203L, 4}, {dy_lst(1).sBatchCommentDate, dy_lst(1).sBatchCommentTime, dy_lst(1).lBatchCommentTimeInSec, dy_lst(1).lBatchLotNoDigit})
        ' Entry 4 is the second text entry, so its text number is 2.
        Assert.Equal({"2", "Operator", "Shift B"}, {dy_lst(4).lBatchTextNo.ToString, dy_lst(4).sBatchTextTitel, dy_lst(4).sbatchText})
    End Sub

    <Fact>
    Public Sub GroupsListTheirChannelNumbers()
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        DllDXADVFileAccess.DXADVGetGroupInfo(0, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        Assert.Equal({"Boiler", "Vacuum"}, arGroupName)
        Assert.Equal({2, 2}, arGroupChannelCount)
        ' Each group's channel numbers are joined with a comma after every number, including the
        ' last.
        Assert.Equal({"1,2,", "3,31,"}, arGroupChannel)
    End Sub

    <Fact>
    Public Sub UsersGiveNameIdAndPassword()
        Dim sUserName As String() = Nothing, sUserID As String() = Nothing, sUserPW As String() = Nothing
        ' The reader returns True when it has read the user table.
        Assert.True(DllDXADVFileAccess.DXAdvGetUserInfo(m_sFile, sUserName, sUserID, sUserPW))
        Assert.Equal({"Miller", "Admin"}, sUserName)
        Assert.Equal({"U01", "U02"}, sUserID)
        Assert.Equal({"pw1", "s3cret"}, sUserPW)
    End Sub

    <Fact>
    Public Sub SignRecordsGiveStatusUserAndTime()
        Dim dy_lst As List(Of cls_ListSign) = DllDXADVFileAccess.DXADVGetSignEx(0, m_sFile)
        Dim dy_s As cls_ListSign = dy_lst(0)
        ' SignNo counts from 1, and lTimeInMSec is the second × 1000 because this signature has no
        ' milliseconds.
        Assert.Equal(Of Object)({1, 1, "Pass", "Approved", "Admin", "05/06/2024", "08:30:08", "08:30:08.000", 1714984208L, 1714984208000L},
                                {dy_s.SignNo, dy_s.lSignStatus, dy_s.sSignStatus, dy_s.sSignComment, dy_s.sSignUser, dy_s.sSignDate, dy_s.sSignTime, dy_s.sSignTimeWithMsec, dy_s.lTimeInSec, dy_s.lTimeInMSec})
        Assert.Equal({"Unsigned", "QA"}, {dy_lst(1).sSignStatus, dy_lst(1).sSignUser})
    End Sub

    <Fact>
    Public Sub LogRecordsGiveFactorUserDetailAndTime()
        Dim dy_lst As List(Of cls_ListLog) = DllDXADVFileAccess.DXADVGetLogInfoEx(0, m_sFile)
        Dim dy_l As cls_ListLog = dy_lst(0)
        Assert.Equal(Of Object)({1, 1, "Miller", "Login", "05/06/2024", "08:30:00", "08:30:00.500", 1714984200L, 1714984200500L},
                                {dy_l.LogNo, dy_l.lLogFactor, dy_l.sLogUser, dy_l.sLogDetail, dy_l.sLogDate, dy_l.sLogTime, dy_l.sLogTimeWithMsec, dy_l.lTimeInSec, dy_l.lTimeInMSec})
        ' Skip(1) checks that exactly one more record follows the first, 8 s after the 08:30:00
        ' start.
        Assert.Equal({"2:3:Admin:Record stop:08:30:08"}, dy_lst.Skip(1).Select(Function(l) l.LogNo & ":" & l.lLogFactor & ":" & l.sLogUser & ":" & l.sLogDetail & ":" & l.sLogTime))
    End Sub

    <Fact>
    Public Sub CC1DataGivesTheCalibrationPointsOfTheSelectedChannels()
        Dim dy_all As List(Of cls_ListCC1Data) = DllDXADVFileAccess.DXADVGetCC1Data(0, m_sFile)
        ' Each calibration point is one entry; channel 1 has two points, numbered from 1 within
        ' its channel.
        Assert.Equal({"1:CH01:1:1:0:0.5", "1:CH01:1:2:100:101", "2:CH02:2:1:0:-0.25"},
                     dy_all.Select(Function(c) c.iChannelNo & ":" & c.sChannelName & ":" & c.iCalibMode & ":" & c.iCalibPointNo & ":" & c.dInputValue & ":" & c.dOutputValue))
        ' Channel 3 has no calibration points, so listing 2 and 3 gives only channel 2's entry.
        Assert.Equal({2}, DllDXADVFileAccess.DXADVGetCC1Data(0, m_sFile, {"2", "3"}).Select(Function(c) c.iChannelNo))
        ' When both lists name channel 2, the result is channel 1's two points, so channel 2 is
        ' left out.
        Assert.Equal({1, 1}, DllDXADVFileAccess.DXADVGetCC1Data(0, m_sFile, {"2"}, {"2"}).Select(Function(c) c.iChannelNo))
    End Sub

    <Fact>
    Public Sub SettingCommandsAreReturnedAndExported()
        ' A GUID in the name keeps parallel or repeated runs from writing to the same temp file.
        Dim sExport As String = Path.Combine(Path.GetTempPath(), "norviza-" & System.Guid.NewGuid.ToString("N") & ".txt")
        Dim sCommands As String = DllDXADVFileAccess.DXADVExportSettingCommand(0, m_sFile, sExport)
        ' Each command ends with Environment.NewLine, including the last, and the returned text is
        ' the same text written to the file.
        Assert.Equal("SR01,VOLT,2V,0,2000" & Environment.NewLine & "SR03,LOG,-3,3" & Environment.NewLine, sCommands)
        Assert.Equal(sCommands, File.ReadAllText(sExport))
        File.Delete(sExport)
    End Sub

    <Fact>
    Public Sub TimeDisplaySplitsRecorderSeconds()
        Dim sDateTime As String = "", sDate As String = "", sTime As String = "", sTimeEasy As String = "", sTimeMsec As String = ""
        ' The second argument adds milliseconds to the recorder second, and the time strings pad
        ' them to three digits ("007"); the returned Date keeps whole seconds.
        Dim dy_dt As Date = DllDXADVFileAccess.DisplayTimeDXA(1714984203, 7, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal(New Date(2024, 5, 6, 8, 30, 3), dy_dt)
        Assert.Equal({"05/06/2024 08:30:03.007", "05/06/2024", "08:30:03.007", "08:30:03", "007"}, {sDateTime, sDate, sTime, sTimeEasy, sTimeMsec})
    End Sub

End Class
