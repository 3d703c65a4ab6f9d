Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The GX reader on the made-up recording stubs/recordings/plant.GDS (through the GX stand-in):
''' display data of CH0101 (long, 1 decimal), CH0102 (short, 2 decimals), the math channel CHA001
''' (long) and the communication channel CHC002 (bool), six rows of min:max pairs 2 s apart from
''' 2024-07-01 10:00:00.250 local time, which is UTC+2 h (time zone 60 min and daylight saving): the
''' library's UTC second of the first row is 1719820800 (08:00:00). Sample serials start at 500.
''' </summary>
Public Class GXTests

    ''' <summary>
    ''' The recording is resolved against the test binary's base folder, so it must sit beside the
    ''' built assembly under recordings; two tests write edited copies of it to the temp folder and
    ''' read those instead.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "plant.GDS")

    ''' <summary>
    ''' xUnit creates a new instance for each test, so this runs before every test; the expected
    ''' strings such as "07/01/2024" and "12.5" are written in invariant form, with the month first
    ''' and a point as decimal separator.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FileInfoListsTheHeaderAndReturnsItsFields()
        ' The ListBox is never shown; it only collects one "label: <tab>value" line per header
        ' field, and those lines are compared below in order.
        Dim dy_lst As New ListBox
        ' fkt_ReadGXFileInfo both fills the list and returns an Object holding a two-column array
        ' of field name and value.
        Dim dy_ar As String(,) = CType(DLLGXFileAccessFkt.fkt_ReadGXFileInfo(m_sFile, dy_lst), String(,))
        ' Start and end lie 10 s apart because six rows 2000 ms apart span five intervals, 5 × 2
        ' s. The started and stopped lines put the bracketed action code before the user, an
        ' unmatched code shows as [UNKNOWN-9], and the group line joins the group names with " -
        ' ".
        Assert.Equal({"File Type: " & vbTab & "Display data", "Device Type: " & vbTab & "GX20-2", "Serial No: " & vbTab & "S5XB01234", "File Message: " & vbTab & "Plant line 3",
                      "Meas. Ch. Count: " & vbTab & "2", "Math Ch. Count: " & vbTab & "1", "Comm. Ch. Count: " & vbTab & "1", "Sampling Int.: " & vbTab & "2000", "Data Count: " & vbTab & "6",
                      "Start Time: " & vbTab & "07/01/2024 10:00:00.250", "End Time: " & vbTab & "07/01/2024 10:00:10.250", "Trigger: " & vbTab & "07/01/2024 10:00:04.250",
                      "Time Zone: " & vbTab & "60", "Daylight Saving: " & vbTab & "1", "Time Correct.: " & vbTab & "1", "Started by: " & vbTab & "[KEY] Miller",
                      "Stopped by: " & vbTab & "[UNKNOWN-9] Admin", "Group Name: " & vbTab & "Line - Power", "Alarm Num.: " & vbTab & "6", "Event Num.: " & vbTab & "4",
                      "Log Num.: " & vbTab & "2", "Sign Num.: " & vbTab & "2", "Process Type: " & vbTab & "Batch", "Calibration: " & vbTab & "APPROXIMATION"}, dy_lst.Items.Cast(Of String))
        ' Row 12 pairs the field name with the end time cut to whole seconds, so "10:00:10.250"
        ' becomes "10:00:10".
        Assert.Equal({"sEndTimeEasy", "10:00:10"}, {dy_ar(12, 0), dy_ar(12, 1)})

        ' Every output of GXGetInfo is ByRef; the strings start empty and the integers at 0, so
        ' the asserts see only what the call writes.
        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = ""
        Dim sSampleRate As String = "", sTimeCorrect As String = "", sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = ""
        Dim sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = "", sStartingCond As String = "", sDividingCond As String = ""
        Dim sGroupName As String = "", sStartDate As String = "", sStartTimeMsec As String = "", sStartTimeEasy As String = "", sEndTimeEasy As String = "", sEndDate As String = "", sEndTimeMsec As String = ""
        Dim lCRCStatus, lMeas, lMath, lExt, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels As Integer
        Dim lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum, lDayLight, lLogNum, lSignatureNum As Integer
        ' Every reader call in this class passes 0 as its first argument.
        DLLGXFileAccessFkt.GXGetInfo(0, m_sFile, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeas, lMath, lExt, lValid, sStartTime, sEndTime, sSampleRate, sTimeCorrect,
                                     sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond,
                                     lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy,
                                     sEndDate, sEndTimeMsec, lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum, lDayLight, lLogNum, lSignatureNum)
        ' The dates and times are local, as in the header list; the user name and its bracketed
        ' action come back in separate outputs, and the starting and dividing conditions come back
        ' as number strings.
        Assert.Equal({"07/01/2024", "10:00:00.250", "10:00:00", "07/01/2024", "10:00:10.250", "10:00:04.250", "Miller", "[KEY]", "Admin", "1", "2"},
                     {sStartDate, sStartTimeMsec, sStartTimeEasy, sEndDate, sEndTimeMsec, sTriggerTime, sStartUser, sStartedBy, sStopUser, sStartingCond, sDividingCond})
        ' lValid is the row count, 6, and lEndSerial is 500 + 6 − 1 = 505. lTriggerNo is 2 because
        ' the trigger at 10:00:04.250 falls on the row 4 s after the start, and rows 0, 1 and 2
        ' lie at 0, 2 and 4 s.
        Assert.Equal({0, 6, 2, 2, 2, 2, 3, 500, 505, 3, 0},
                     {lCRCStatus, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmON, lStartSerial, lEndSerial, lLogDigit, lImageNum})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' ti_3 is primed with text so the test proves GXGetFileElements overwrites it with an
        ' empty string; the ti_* tags are module-level globals that keep their values between
        ' calls.
        mod_globalvariable.ti_3 = "left over"
        ' Besides filling the globals, the call returns a name/value array; row 55 pairs the tag
        ' name "ti_R" with its value.
        Dim dy_ar As String(,) = CType(DLLGXFileAccessFkt.GXGetFileElements(0, m_sFile), String(,))
        ' The header, serial and batch tags keep no blanks.
        Assert.Equal({"Plantline3", "GX20-2", "S5XB01234", "12", "Line", "Power", ""}, {ti_F, ti_R, ti_S, ti_C, ti_1, ti_2, ti_3})
        ' The date tags split the library's UTC seconds.
        Assert.Equal({"01", "07", "24", "2024", "08", "00", "00"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' ti_B drops the blank of the batch name "Batch 7"; lot number 7 is zero-padded to one,
        ' two, three and four digits in ti_L to ti_LLLL, and ti_C1 to ti_C3 carry the three batch
        ' comments.
        Assert.Equal({"Batch7", "7", "07", "007", "0007", "Start of batch", "Pressure ok", "End of batch"}, {ti_B, ti_L, ti_LL, ti_LLL, ti_LLLL, ti_C1, ti_C2, ti_C3})
        Assert.Equal({"ti_R", "GX20-2"}, {dy_ar(55, 0), dy_ar(55, 1)})
    End Sub

    <Fact>
    Public Sub ChannelInfoOfOneChannelAndOfAll()
        ' iChannelNo is a Short, so the expected value is written 102S; a plain 102 would box as
        ' Integer and fail to compare equal.
        Dim iChannelNo As Short, sName As String = "", sTag As String = "", sUnit As String = "", sTagComment As String = ""
        Dim lType, lDec, lColor, lyAxis, llinScl, llogMin, llogMax, lDataType As Integer, dMin, dMax As Double
        ' The channel index is zero-based, so 1 selects the second measuring channel, CH0102, and
        ' its number 102 comes back in iChannelNo.
        DLLGXFileAccessFkt.GXGetChDataInfo(0, m_sFile, 1, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType, 0, sTagComment)
        ' Assert.Equal(Of Object) boxes every element so the mixed Short, String, Integer and
        ' Double values compare by value.
        Assert.Equal(Of Object)({102S, "CH0102", "PI102", "PI102", "bar", 1, 2, 65280, 0.0, 100.0, 1, 0, 2, 2},
                                {iChannelNo, sName, sTag, sTagComment, sUnit, lType, lDec, lColor, dMin, dMax, llinScl, llogMin, llogMax, lDataType})

        ' GXGetChDataInfoEx returns all four channels in file order: the two measuring channels,
        ' then the math channel, then the communication channel.
        Dim dy_lst As List(Of cls_ListChannelInfo) = DLLGXFileAccessFkt.GXGetChDataInfoEx(0, m_sFile)
        Assert.Equal({101, 102, 1001, 2002}, dy_lst.Select(Function(c) c.iChannelNo))
        ' iChannelType numbers the kind of channel: 1 measuring, 2 math, 3 communication.
        Assert.Equal({1, 1, 2, 3}, dy_lst.Select(Function(c) c.iChannelType))
        ' The math channel's tag and tag comment both equal its name CHA001, while the
        ' communication channel has tag DO02, comment Pump and data type 1.
        Assert.Equal({"CHA001", "CHA001", "kW", "DO02", "Pump", "1"}, {dy_lst(2).sChannelTag, dy_lst(2).sChannelTagComment, dy_lst(2).sChannelUnit, dy_lst(3).sChannelTag, dy_lst(3).sChannelTagComment, dy_lst(3).iChannelDataType.ToString})
    End Sub

    <Fact>
    Public Sub MeasDataExListsEveryValueWithItsChannelTimeAndEvent()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Nothing for both the include and the exclude list means no channel filter, and False
        ' switches off the demo masking shown in the next test; the four time arrays start as
        ' Nothing and come back allocated.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DLLGXFileAccessFkt.GXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        ' There is one record per channel and row, 4 × 6 = 24, ordered channel by channel, so
        ' index 1 is CH0101's second row.
        Assert.Equal(24, dy_lst.Count)
        Dim dy_v As cls_ListMeasurementValues = dy_lst(1)
        ' Serial 501 is the start serial 500 plus row 1. lTimeInSec is the first row's UTC second
        ' 1719820800 plus 2 s, and lTimeInSecMsec is 1719820802 × 1000 + 250 = 1719820802250,
        ' while the date and time strings show local time two hours ahead.
        Assert.Equal(Of Object)({101, 0, 252.0, 253.0, 1, 1, "07/01/2024", "07/01/2024 10:00:02", "10:00:02.250", "10:00:02", "250", 1719820802L, 250L, 1719820802250L, 1, "Meas", 1, "CH0101", "TI101", 501L},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.ValueMax, dy_v.AlarmStatus, dy_v.DecPoint, dy_v.sDate, dy_v.sDateTime, dy_v.sTime, dy_v.sTimeEasy, dy_v.sTimeMsec,
                                 dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.lTimeInSecMsec, dy_v.MeasurementIndex, dy_v.sChannelTyp, dy_v.lChannelTyp, dy_v.sChannelName, dy_v.sChannelTAG, dy_v.lSerial})
        ' dtDateTime is local as well and drops the 250 ms.
        Assert.Equal(New Date(2024, 7, 1, 10, 0, 2), dy_v.dtDateTime)
        ' Each record gets the message written at its serial.
        Assert.Equal(Of Object)({1, 2, "Valve open", "Miller", "Key entry"}, {dy_v.lEventMessageNo, dy_v.lEventUserInfo, dy_v.sEventStr, dy_v.sEventUser, dy_v.sEventActDataType})
        ' Only rows whose serial carries a message get text; the other rows of CH0101 keep an
        ' empty string.
        Assert.Equal({"", "Valve open", "", "Level low", "Check", "Note"}, dy_lst.Take(6).Select(Function(v) v.sEventStr))
        ' Rounding to six places keeps binary fractions left by the division from breaking the
        ' exact comparison.
        Dim fValues = Function(iChannel As Integer, bMax As Boolean) dy_lst.Where(Function(v) v.Channel = iChannel).Select(Function(v) Math.Round(If(bMax, v.ValueMax, v.ValueMin), 6))
        ' raw / 10 ^ decimals; the bool channel unscaled
        Assert.Equal({250.0, 252, 254, 253, 251, 250}, fValues(101, False))
        ' CH0102 has two decimals, so its maxima keep fractions such as 12.5.
        Assert.Equal({12.5, 13.5, 14.5, 13.8, 13.0, 12.0}, fValues(102, True))
        Assert.Equal({4000.0, 4200, 4400, 4300, 4100, 4000}, fValues(1001, False))
        ' The communication channel's maxima are stored 0 and 1 and are not divided.
        Assert.Equal({1.0, 1, 0, 0, 1, 0}, fValues(2002, True))
        ' Row 0 of each channel, in list order, shows the type names of types 1, 2 and 3.
        Assert.Equal({"Meas", "Meas", "Math", "Comm"}, dy_lst.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.sChannelTyp))
        ' The time array holds one local entry per row, every 2 s from 10:00:00.250.
        Assert.Equal({"10:00:00.250", "10:00:02.250", "10:00:04.250", "10:00:06.250", "10:00:08.250", "10:00:10.250"}, sTime.Take(6))
    End Sub

    <Fact>
    Public Sub MeasDataExSelectsMathAndCommunicationChannelsByTheirNumbersAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' CHA001 is channel 1001 and CHC002 channel 2002; no channel is numbered 1.
        Dim dy_include As List(Of cls_ListMeasurementValues) = DLLGXFileAccessFkt.GXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1001", "2002", "1"}, Nothing, False)
        ' Numbers match whole, so "1" selects nothing even though 101 and 1001 contain that digit;
        ' ChannelIndex stays the position among all four channels, 2 and 3, not among the selected
        ' ones.
        Assert.Equal({"1001:2:CHA001", "2002:3:CHC002"}, dy_include.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & v.sChannelName))
        ' Excluding 101 and 2002 leaves 102 and 1001, 2 × 6 = 12 records.
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DLLGXFileAccessFkt.GXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"101", "2002"}, False)
        Assert.Equal({102, 1001}, dy_exclude.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel))
        Assert.Equal(12, dy_exclude.Count)

        ' Leaving out the final argument keeps its default, which turns on the demo masking.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DLLGXFileAccessFkt.GXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1001"}, Nothing)
        ' Rows 0 and 5 read 0 and "DEMO", while rows 1 to 4 keep the values of the unmasked list;
        ' every record's event text becomes "DEMO", with or without a message at its serial.
        Assert.Equal({0, 4200.0, 4400, 4300, 4100, 0}, dy_demo.Select(Function(v) v.ValueMin))
        Assert.Equal({"DEMO", "07/01/2024", "07/01/2024", "07/01/2024", "07/01/2024", "DEMO"}, dy_demo.Select(Function(v) v.sDate))
        Assert.All(dy_demo, Sub(v) Assert.Equal("DEMO", v.sEventStr))
        ' The unmasked rows keep their local DateTime.
        Assert.Equal(New Date(2024, 7, 1, 10, 0, 2), dy_demo(1).dtDateTime)
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArrays()
        ' iValidNum is the row count; arrays declared with it as upper bound get 6 + 1 = 7 rows,
        ' row 0 of each data array is a header and rows 1 to 6 carry data.
        Dim iValidNum As Integer = 6
        ' Entries 1 to 4 pick channel indexes 0 to 3 for data columns 1 to 4.
        Dim sChIndex As String() = {"", "0", "1", "2", "3", Nothing}
        ' iDecPoint and lChannelDataType follow the same column numbering: column 1 gets one
        ' decimal, column 2 two, and only columns 1 to 4 are read back below.
        Dim iDecPoint As Integer() = {0, 1, 2, 0, 0}, lChannelDataType As Integer() = {0, 3, 2, 3, 1}, lLinearScaleFlag(4) As Integer
        Dim sDate(iValidNum) As String, sTime(iValidNum) As String, sTimeEasy(iValidNum) As String, sTimeMsec(iValidNum) As String
        ' Min, max and alarm status share the shape (row, column).
        Dim dDatamin(iValidNum, 4) As Double, dDatamax(iValidNum, 4) As Double, sDataAlarmStatus(iValidNum, 4) As String
        ' Freshly allocated time arrays, their elements empty.
        DLLGXFileAccessFkt.GXGetMeasData(0, m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lLinearScaleFlag)
        ' The times show the library's UTC seconds.
        Assert.Equal({"08:00:00.250", "08:00:02.250", "08:00:04.250", "08:00:06.250"}, sTime.Take(4))
        ' Unlike the data arrays, the time arrays put the first row at index 0, so index 5 is the
        ' sixth row, 10 s after the start.
        Assert.Equal({"07/01/2024", "08:00:10", "250"}, {sDate(5), sTimeEasy(5), sTimeMsec(5)})
        ' fColumn reads all iValidNum + 1 rows of one column, header included, rounded to six
        ' places.
        Dim fColumn = Function(dData As Double(,), iPos As Integer) Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dData(k, iPos), 6))
        ' Row 0 holds the channel index.
        Assert.Equal({0.0, 250, 252, 254, 253, 251, 250}, fColumn(dDatamin, 1))
        ' Column 2 carries header 1, CH0102, and its two-decimal maxima.
        Assert.Equal({1.0, 12.5, 13.5, 14.5, 13.8, 13, 12}, fColumn(dDatamax, 2))
        ' Column 3 is the math channel, index 2, whose maxima differ from the minima listed in the
        ' list form.
        Assert.Equal({2.0, 4100, 4300, 4500, 4350, 4200, 4000}, fColumn(dDatamax, 3))
        ' Column 4 is the communication channel, index 3, with stored minima 0 or 1.
        Assert.Equal({3.0, 0, 1, 1, 0, 0, 0}, fColumn(dDatamin, 4))
        ' Alarm status comes back as a string per cell, here for data rows 1 to 4 of column 1.
        Assert.Equal({"0", "1", "1", "0"}, Enumerable.Range(1, 4).Select(Function(k) sDataAlarmStatus(k, 1)))
    End Sub

    <Fact>
    Public Sub DisplayFilesPairMinAndMaxEventFilesGiveOneValuePerSample()
        ' A GUID in the name gives each run its own temp file.
        Dim sEventFile As String = Path.Combine(Path.GetTempPath(), "norviza-" & System.Guid.NewGuid.ToString("N") & ".GEV")
        ' Only the header's file type changes from 1 to 2; the rows stay the same, so any
        ' difference below comes from the file type alone.
        File.WriteAllText(sEventFile, File.ReadAllText(m_sFile).Replace("H;filetype;1", "H;filetype;2"))
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Both reads select CH0102 and the communication channel, so records 0 to 5 belong to 102
        ' and records 6 to 11 to 2002.
        Dim dy_display As List(Of cls_ListMeasurementValues) = DLLGXFileAccessFkt.GXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"102", "2002"}, Nothing, False)
        Dim dy_event As List(Of cls_ListMeasurementValues) = DLLGXFileAccessFkt.GXGetMeasDataEx(0, sEventFile, sDate, sTime, sTimeEasy, sTimeMsec, {"102", "2002"}, Nothing, False)
        ' Display data keeps the stored min:max pair, 12 and 12.5 in row 0.
        Assert.Equal({"12:12.5", "13:13.5", "14:14.5"}, dy_display.Take(3).Select(Function(v) v.ValueMin & ":" & v.ValueMax))
        ' The communication channel's display rows keep pairs such as 0:1.
        Assert.Equal({"0:1", "1:1", "1:0"}, dy_display.Skip(6).Take(3).Select(Function(v) v.ValueMin & ":" & v.ValueMax))
        ' An event file's value is the row's first.
        Assert.Equal({"12:12", "13:13", "14:14"}, dy_event.Take(3).Select(Function(v) v.ValueMin & ":" & v.ValueMax))
        ' The bool channel's row 0 becomes 0:0, the first of its stored pair 0:1.
        Assert.Equal({"0:0", "1:1", "1:1"}, dy_event.Skip(6).Take(3).Select(Function(v) v.ValueMin & ":" & v.ValueMax))

        ' Column 1 takes channel index 3, the communication channel.
        Dim sChIndex As String() = {"", "3", Nothing}
        Dim sArrTime(6) As String, sArrDate(6) As String, sArrEasy(6) As String, sArrMsec(6) As String
        Dim dDatamin(6, 1) As Double, dDatamax(6, 1) As Double, sAlarm(6, 1) As String
        sArrTime(0) = "0"
        sArrMsec(0) = "0"
        ' Decimal count, data type and scale flag are passed inline per column; column 1 gets data
        ' type 1, the type GXGetChDataInfoEx reports for that channel.
        DLLGXFileAccessFkt.GXGetMeasData(0, sEventFile, sChIndex, 6, {0, 0}, sArrDate, sArrTime, sArrEasy, sArrMsec, dDatamin, dDatamax, {0, 1}, sAlarm, {0, 0})
        ' Min and max agree row by row in an event file and equal this channel's display minima,
        ' 0, 1, 1, 0, 0, 0.
        Assert.Equal({0.0, 1, 1, 0, 0, 0}, Enumerable.Range(1, 6).Select(Function(k) dDatamin(k, 1)))
        Assert.Equal({0.0, 1, 1, 0, 0, 0}, Enumerable.Range(1, 6).Select(Function(k) dDatamax(k, 1)))
        File.Delete(sEventFile)
    End Sub

    <Fact>
    Public Sub AlarmsSingleAndListWithTheirCodeTables()
        ' False disables demo masking, as for the measurement list.
        Dim dy_lst As List(Of cls_ListAlarmValues) = DLLGXFileAccessFkt.GXGetAlarmInfoEx(0, m_sFile, False)
        Dim dy_a As cls_ListAlarmValues = dy_lst(0)
        ' Serial 501 ties the alarm to row 1; both time numbers hold 1719820802 × 1000 + 250, and
        ' the end equals the start here.
        Assert.Equal(Of Object)({"CH0101", 101, 1, 501, "07/01/2024", "10:00:02", "10:00:02.250", 1719820802250L, "10:00:02", 1719820802250L},
                                {dy_a.sAlarmChannelName, dy_a.lAlarmChannelNo, dy_a.lAlarmStartNo, dy_a.lAlarmSerial, dy_a.sAlarmStartDate, dy_a.sAlarmStartTime, dy_a.sAlarmStartTimeWithMsec, dy_a.lAlarmStartTimeInSec, dy_a.sAlarmEndTime, dy_a.lAlarmEndTimeInSec})
        ' The alarm list numbers a channel by the digits of its name alone.
        Assert.Equal({101, 102, 101, 1, 2, 102}, dy_lst.Select(Function(a) a.lAlarmChannelNo))
        ' Alarm types come from a code table; an unmatched code gives an empty name and short
        ' name, as in the sixth alarm.
        Assert.Equal({"High", "Low", "High", "Difference High", "Delay High", ""}, dy_lst.Select(Function(a) a.sAlarmType))
        Assert.Equal({"H", "L", "H", "dH", "tH", ""}, dy_lst.Select(Function(a) a.sAlarmTypeShort))
        ' Levels pass through as stored, so the difference alarm keeps 1234 and the unmatched
        ' alarm 0.
        Assert.Equal({1, 3, 1, 1234, 4, 0}, dy_lst.Select(Function(a) a.lAlarmLevel))
        ' Action codes map to ON, ACK and OFF; an unmatched code gives "UNKNOWN".
        Assert.Equal({"ON", "ACK", "OFF", "ON", "ON", "UNKNOWN"}, dy_lst.Select(Function(a) a.sAlarmAction))
        ' With the default demo mode the first and last alarms show "DEMO" in place of their
        ' action while the middle ones keep theirs.
        Assert.Equal({"DEMO", "ACK", "OFF", "ON", "ON", "DEMO"}, DLLGXFileAccessFkt.GXGetAlarmInfoEx(0, m_sFile).Select(Function(a) a.sAlarmAction))

        Dim lChannelNo, lStartNo, lLevel, lSerial As Integer, sDate As String = "", sTime As String = "", sType As String = "", sTypeShort As String = "", sAction As String = ""
        ' The alarm index is zero-based, so 1 fetches the second alarm.
        DLLGXFileAccessFkt.GXGetAlarmInfo(0, m_sFile, 1, lChannelNo, lStartNo, sDate, sTime, sType, sTypeShort, lLevel, sAction, lSerial)
        ' The single alarm numbers its channel by index + 1.
        Assert.Equal(Of Object)({2, 2, "07/01/2024", "10:00:04.250", "Low", "L", 3, "ACK", 502}, {lChannelNo, lStartNo, sDate, sTime, sType, sTypeShort, lLevel, sAction, lSerial})
    End Sub

    <Fact>
    Public Sub EventsSingleAndListWithTheirActionTables()
        ' False disables demo masking here as well.
        Dim dy_lst As List(Of cls_ListEvents) = DLLGXFileAccessFkt.GXGetEventInfoEx(0, m_sFile, False)
        Dim dy_e As cls_ListEvents = dy_lst(0)
        ' EventNo counts from 0 and scan number 1 is the row with serial 501; lTimeInMSec and
        ' lActTimeInMSec hold whole UTC seconds, and the action time lies 2 s after the event
        ' time.
        Assert.Equal(Of Object)({0, 1, 1, 501, "Valve open", "Miller", 2, 3, "Power", "07/01/2024", "10:00:02", "10:00:02.250", 1719820802L, "10:00:04.250", 1719820804L},
                                {dy_e.EventNo, dy_e.lEventScanNo, dy_e.lEventMessageNo, dy_e.lEventMsgSerial, dy_e.sEventStr, dy_e.sEventUser, dy_e.lEventUserInfo, dy_e.lEventGroupID, dy_e.sEventGroupName,
                                 dy_e.sEventDate, dy_e.sEventTime, dy_e.sEventTimeWithMsec, dy_e.lTimeInMSec, dy_e.sEventActTimeWithMsec, dy_e.lActTimeInMSec})
        ' Action codes map through a table; the doubled blanks of the third text are part of its
        ' entry, and an unmatched code gives "unknown".
        Assert.Equal({"Key entry", "Event entry", "Key  when  the  user  is  valid", "unknown"}, dy_lst.Select(Function(e) e.sEventActDataType))
        ' Group IDs resolve to the group of that number, ID 3 to Power; the other events show
        ' "ALL".
        Assert.Equal({"Power", "ALL", "Line", "ALL"}, dy_lst.Select(Function(e) e.sEventGroupName))
        ' Demo mode replaces the resolved group names with "DEMO" and leaves "ALL" as it is.
        Assert.Equal({"DEMO", "ALL", "DEMO", "ALL"}, DLLGXFileAccessFkt.GXGetEventInfoEx(0, m_sFile).Select(Function(e) e.sEventGroupName))

        Dim lScanNo, lMessageNo, lUserInfo, lSerial As Integer, sDate As String = "", sTime As String = "", sDataType As String = "", sStr As String = "", sUser As String = "", sActDate As String = "", sActTime As String = ""
        ' Event index 0 selects the first event.
        DLLGXFileAccessFkt.GXGetEventInfo(0, m_sFile, 0, lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActDate, sActTime, "", lSerial)
        ' The single event has the list's action table and local times.
        Assert.Equal(Of Object)({1, "07/01/2024", "10:00:02.250", "Key entry", 1, 2, "Valve open", "Miller", "10:00:04.250", 501},
                                {lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActTime, lSerial})
    End Sub

    <Fact>
    Public Sub BatchInfoGivesNameLotCommentsAndTexts()
        ' s takes every output this test ignores; it can be passed ByRef several times in one
        ' call.
        Dim lFlag, lNo As Integer, sName As String = "", sApp As String = "", sC1 As String = "", sC2 As String = "", sC3 As String = "", sStartAction As String = ""
        Dim sStartUser As String = "", sStopAction As String = "", sStopUser As String = "", sT1 As String = "", sT2 As String = "", sT3 As String = "", s As String = ""
        Dim sU1 As String = "", sTime1 As String = "", sU3 As String = "", sTime3 As String = ""
        ' The ByRef outputs carry the header fields, and the returned list carries comments and
        ' texts.
        Dim dy_lst As List(Of cls_ListBatchData) = DLLGXFileAccessFkt.GXGetBatchInfo(0, m_sFile, lFlag, sName, lNo, sApp, sC1, sC2, sC3, sStartAction, sStartUser, sStopAction, sStopUser,
                                                                                      sT1, sT2, sT3, s, s, s, s, s, sU1, sTime1, s, s, sU3, sTime3)
        ' sT3 stays empty because the recording has only two texts.
        Assert.Equal(Of Object)({1, "Batch 7", 7, "Application", "Start of batch", "Pressure ok", "End of batch", "[KEY]", "Miller", "[UNKNOWN-9]", "Admin", "Drying", "Shift A", ""},
                                {lFlag, sName, lNo, sApp, sC1, sC2, sC3, sStartAction, sStartUser, sStopAction, sStopUser, sT1, sT2, sT3})
        ' The user times are local and cut to whole seconds.
        Assert.Equal({"Miller", "07/01/2024 10:00:00", "Admin", "07/01/2024 10:00:10"}, {sU1, sTime1, sU3, sTime3})
        ' The three comments numbered 1 to 3 come first, then the two texts with comment number 0.
        Assert.Equal({1, 2, 3, 0, 0}, dy_lst.Select(Function(b) b.lBatchCommentNo))
        ' Comment 2 has UTC second 1719820800 + 6 = 1719820806 with its 250 ms kept apart; its lot
        ' digit count 3 equals lLogDigit from the header.
        Assert.Equal(Of Object)({"07/01/2024", "10:00:06", 1719820806L, 250L, 3}, {dy_lst(1).sBatchCommentDate, dy_lst(1).sBatchCommentTime, dy_lst(1).lBatchCommentTimeInSec, dy_lst(1).lBatchCommentTimeInMSec, dy_lst(1).lBatchLotNoDigit})
        ' The last entry is text 2 with its title and text.
        Assert.Equal({"2", "Operator", "Shift A"}, {dy_lst(4).lBatchTextNo.ToString, dy_lst(4).sBatchTextTitel, dy_lst(4).sbatchText})
    End Sub

    <Fact>
    Public Sub GroupsListTheirChannelsPlainAndEx()
        ' The three arrays start as Nothing and come back allocated, one entry per group.
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        Dim dy_plain As List(Of cls_ListGroups) = DLLGXFileAccessFkt.GXGetGroupInfo(0, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        Assert.Equal({"Line", "Power"}, arGroupName)
        Assert.Equal({2, 2}, arGroupChannelCount)
        ' Channel lists end with a comma, and each number is read from the digits of the channel
        ' name, so CHA001 and CHC002 become 1 and 2.
        Assert.Equal({"101,102,", "1,2,"}, arGroupChannel)
        ' lGroupNo counts groups by position, so Power, stored as group 3, gets 2 here.
        Assert.Equal({1, 2}, dy_plain.Select(Function(g) g.lGroupNo))

        ' The Ex form keeps the stored group number, lists numbers without a trailing comma and
        ' adds the channel names.
        Dim dy_ex As List(Of cls_ListGroups) = DLLGXFileAccessFkt.GXGetGroupInfoEx(0, m_sFile, False)
        Assert.Equal({"3:Power:2:1,2:CHA001,CHC002"}, dy_ex.Skip(1).Select(Function(g) g.lGroupNo & ":" & g.sGroupName & ":" & g.lGroupChannelCount & ":" & g.sGroupChannelList & ":" & g.sGroupChannelListName))
        ' Demo mode masks every group's channel list.
        Assert.Equal({"DEMO", "DEMO"}, DLLGXFileAccessFkt.GXGetGroupInfoEx(0, m_sFile).Select(Function(g) g.sGroupChannelList))
    End Sub

    <Fact>
    Public Sub GroupsWithoutChannelsOrDigitsAndNumbersInsideOthers()
        ' Group 2 has no channels (not valid), group 3 lists CH0101 (101) before CHA001 (1), group 4
        ' only a channel whose name has no digits.
        Dim sGroupFile As String = Path.Combine(Path.GetTempPath(), "norviza-" & System.Guid.NewGuid.ToString("N") & ".GDS")
        ' Both edits are plain text replacements, so they depend on the exact lines "2002;CHC002"
        ' and "G;3;Power;1001,2002" in the recording.
        File.WriteAllText(sGroupFile, File.ReadAllText(m_sFile).Replace("2002;CHC002", "2002;Pump").Replace("G;3;Power;1001,2002", "G;2;Spare;" & vbLf & "G;3;Power;101,1001" & vbLf & "G;4;Pump;2002"))
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        Dim dy_plain As List(Of cls_ListGroups) = DLLGXFileAccessFkt.GXGetGroupInfo(0, sGroupFile, arGroupName, arGroupChannelCount, arGroupChannel)
        ' The empty group keeps its slot with a Nothing name, so the later groups stay at their
        ' positions.
        Assert.Equal({"Line", Nothing, "Power", "Pump"}, arGroupName)
        ' The empty group gets number 0, while the valid groups keep their positions 1, 3 and 4.
        Assert.Equal({1, 0, 3, 4}, dy_plain.Select(Function(g) g.lGroupNo))

        Dim dy_ex As List(Of cls_ListGroups) = DLLGXFileAccessFkt.GXGetGroupInfoEx(0, sGroupFile, False)
        ' The Ex list drops the empty group; group 3 still lists 1 after 101, so a number
        ' contained in another is kept, and group 4's channel without digits yields count 0 and
        ' empty lists.
        Assert.Equal({"1:2:101,102:CH0101,CH0102", "3:2:101,1:CH0101,CHA001", "4:0::"}, dy_ex.Select(Function(g) g.lGroupNo & ":" & g.lGroupChannelCount & ":" & g.sGroupChannelList & ":" & g.sGroupChannelListName))
        Dim dy_info As New ListBox
        DLLGXFileAccessFkt.fkt_ReadGXFileInfo(sGroupFile, dy_info)
        ' The header's group line joins only the three valid groups.
        Assert.Contains("Group Name: " & vbTab & "Line - Power - Pump", dy_info.Items.Cast(Of String))
        File.Delete(sGroupFile)
    End Sub

    <Fact>
    Public Sub UsersGiveNameIdAndPassword()
        Dim sUserName As String() = Nothing, sUserID As String() = Nothing, sUserPW As String() = Nothing
        ' The call returns True after reading the users and fills three parallel arrays, one entry
        ' per user.
        Assert.True(DLLGXFileAccessFkt.GXGetUserInfo(m_sFile, sUserName, sUserID, sUserPW))
        Assert.Equal({"Miller", "Admin"}, sUserName)
        Assert.Equal({"U01", "U02"}, sUserID)
        Assert.Equal({"pw1", "s3cret"}, sUserPW)
    End Sub

    <Fact>
    Public Sub SignRecordsGiveStatusUserAndTime()
        Dim dy_lst As List(Of cls_ListSign) = DLLGXFileAccessFkt.GXGetSignEx(0, m_sFile)
        Dim dy_s As cls_ListSign = dy_lst(0)
        ' Status 0 maps to "Pass"; the time is the start second plus 10, 1719820810, and its
        ' millisecond form adds 250 after multiplying by 1000.
        Assert.Equal(Of Object)({1, 0, "Pass", "Approved", "Admin", "07/01/2024", "10:00:10", "10:00:10.250", 1719820810L, 1719820810250L},
                                {dy_s.SignNo, dy_s.lSignStatus, dy_s.sSignStatus, dy_s.sSignComment, dy_s.sSignUser, dy_s.sSignDate, dy_s.sSignTime, dy_s.sSignTimeWithMsec, dy_s.lTimeInSec, dy_s.lTimeInMSec})
        ' The second record is unsigned, with user QA.
        Assert.Equal({"Unsigned", "QA"}, {dy_lst(1).sSignStatus, dy_lst(1).sSignUser})
    End Sub

    <Fact>
    Public Sub LogRecordsGiveFactorUserDetailAndTime()
        Dim dy_lst As List(Of cls_ListLog) = DLLGXFileAccessFkt.GXGetLogInfoEx(0, m_sFile)
        Dim dy_l As cls_ListLog = dy_lst(0)
        ' Log 1 lies at the first row's second 1719820800, and its millisecond form is 1719820800
        ' × 1000 + 250.
        Assert.Equal(Of Object)({1, 1, "Miller", "Login from panel", "07/01/2024", "10:00:00", "10:00:00.250", 1719820800L, 1719820800250L},
                                {dy_l.LogNo, dy_l.lLogFactor, dy_l.sLogUser, dy_l.sLogDetail, dy_l.sLogDate, dy_l.sLogTime, dy_l.sLogTimeWithMsec, dy_l.lTimeInSec, dy_l.lTimeInMSec})
        ' The second log has factor 3 and an empty detail, 10 s later.
        Assert.Equal({"2:3:Admin::10:00:10"}, dy_lst.Skip(1).Select(Function(l) l.LogNo & ":" & l.lLogFactor & ":" & l.sLogUser & ":" & l.sLogDetail & ":" & l.sLogTime))
    End Sub

    <Fact>
    Public Sub CC1DataGivesTheCalibrationPointsOfTheSelectedChannels()
        ' Without filters every calibration point comes back, ordered by channel, with points
        ' numbered from 1 within each channel.
        Dim dy_all As List(Of cls_ListCC1Data) = DLLGXFileAccessFkt.GXGetCC1Data(0, m_sFile)
        Assert.Equal({"101:CH0101:1:1:0:0.5", "101:CH0101:1:2:100:101", "102:CH0102:2:1:0:-0.25"},
                     dy_all.Select(Function(c) c.iChannelNo & ":" & c.sChannelName & ":" & c.iCalibMode & ":" & c.iCalibPointNo & ":" & c.dInputValue & ":" & c.dOutputValue))
        ' Channel 1001 has no calibration points, so the include list returns only CH0102's point.
        Assert.Equal({102}, DLLGXFileAccessFkt.GXGetCC1Data(0, m_sFile, {"102", "1001"}).Select(Function(c) c.iChannelNo))
        ' With 102 in both lists only CH0101's points return: the exclude list removes 102, and
        ' the include list then narrows nothing.
        Assert.Equal({101, 101}, DLLGXFileAccessFkt.GXGetCC1Data(0, m_sFile, {"102"}, {"102"}).Select(Function(c) c.iChannelNo))
    End Sub

End Class
