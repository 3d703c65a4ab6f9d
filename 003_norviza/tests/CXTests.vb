Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The CX reader on the made-up recording stubs/recordings/kiln.CDS (through the CX stand-in):
''' channels 1 (short, 1 decimal), 2 (long, 2 decimals), 3 (short, log kind 4), the control channel
''' 101 (short, 1 decimal) and the math channel 31 (short, log kind 3 over 0..4000 and decades
''' 0..4), six rows of min:max pairs 2 s apart from 2024-03-11 14:00:01.250 (recorder second
''' 1710165601).
''' </summary>
Public Class CXTests

    ''' <summary>
    ''' Path of the recording, resolved against the test output folder so that it is found wherever
    ''' the runner starts. Every test except the time-display one reads this file.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "kiln.CDS")

    Public Sub New()
        ' xUnit creates a new instance of the class for each test, so this culture is set on the
        ' test thread before every test. The expected date, time and number strings below are
        ' written in the invariant culture's formats.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FileInfoListsTheHeaderAndReturnsItsFields()
        ' The ListBox only collects the header lines the reader adds. The test reads its Items; no
        ' form is shown.
        Dim dy_lst As New ListBox
        ' The result is cast to a two-column string array: column 0 holds a field key and column 1
        ' its value, as row 11 below shows.
        Dim dy_ar As String(,) = CType(DllCXFileAccess.fkt_ReadCXFileInfo(m_sFile, dy_lst), String(,))
        ' Only the first eight lines are checked in order, each as a label and a value separated
        ' by a tab. The later lines are only checked for presence, so their order can change
        ' without failing this test.
        Assert.Equal({"File Type: " & vbTab & "Display data", "Device Type: " & vbTab & "CX2020", "Serial No: " & vbTab & "S6B812345", "File Message: " & vbTab & "Kiln run",
                      "Meas. Ch. Count: " & vbTab & "3", "Math Ch. Count: " & vbTab & "1", "Ext. Ch. Count: " & vbTab & "0", "Ctrl. Ch. Count: " & vbTab & "1"}, dy_lst.Items.Cast(Of String).Take(8))
        Assert.Contains("Start Time: " & vbTab & "03/11/2024 14:00:01.250", dy_lst.Items.Cast(Of String))
        Assert.Contains("Trigger: " & vbTab & "03/11/2024 14:00:05.250", dy_lst.Items.Cast(Of String))
        Assert.Contains("Started by: " & vbTab & "[REMOTE] Weber", dy_lst.Items.Cast(Of String))
        Assert.Contains("Group Name: " & vbTab & "Kiln - Air", dy_lst.Items.Cast(Of String))
        ' End minus start is 10 s: five steps of 2 s between the six rows.
        Assert.Equal({"sEndTime", "03/11/2024 14:00:11.250"}, {dy_ar(11, 0), dy_ar(11, 1)})
        ' Rows are picked by index, so inserting a row in the reader's array shifts all of these
        ' checks. Row 9 gives the six rows; rows 12 and 13 give the start and end time without
        ' milliseconds.
        Assert.Equal({"2000", "6", "14:00:01", "14:00:11", "1", "[KEY] Kraus", "3", "2", "2", "2"},
                     {dy_ar(8, 1), dy_ar(9, 1), dy_ar(12, 1), dy_ar(13, 1), dy_ar(15, 1), dy_ar(17, 1), dy_ar(19, 1), dy_ar(20, 1), dy_ar(21, 1), dy_ar(22, 1)})

        ' Every ByRef output starts empty or zero, so a field the call leaves unset shows up as a
        ' mismatch.
        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = ""
        Dim sSampleRate As String = "", sTimeCorrect As String = "", sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = ""
        Dim sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = "", sGroupName As String = ""
        Dim lCRCStatus, lMeas, lMath, lExt, lCtrl, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lCtrlEventNum, lPVEventNum As Integer
        ' Besides the file path, the call is given a leading 0 and two empty strings as they
        ' stand. It fills every ByRef argument in between.
        DllCXFileAccess.CXGetInfo(0, m_sFile, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeas, lMath, lExt, lCtrl, lValid, sStartTime, sEndTime, sSampleRate,
                                  sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy,
                                  lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lCtrlEventNum, lPVEventNum, "", "")
        ' The combined trigger value comes back split into a date and a time. Each user line is
        ' split into a bracketed action and a name, the same pair that the list shows as one
        ' "Started by" line.
        Assert.Equal({"03/11/2024", "14:00:05.250", "Weber", "[REMOTE]", "Kraus", "[KEY]"}, {sTriggerDate, sTriggerTime, sStartUser, sStartedBy, sStopUser, sStoppedBy})
        ' Of the three alarms only the one of channel 2 is still on at the end.
        Assert.Equal({0, 3, 1, 0, 1, 6, 2, 1, 2, 3, 3, 2, 1, 1, 4, 2, 2},
                     {lCRCStatus, lMeas, lMath, lExt, lCtrl, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lCtrlEventNum, lPVEventNum})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' ti_3 is set before the call so the test proves that the call clears a tag the recording
        ' leaves empty, rather than keeping the value from earlier.
        mod_globalvariable.ti_3 = "left over"
        ' The report tags are module-level fields of mod_globalvariable. The call sets them and
        ' also returns them as key/value rows.
        Dim dy_ar As String(,) = CType(DllCXFileAccess.CXGetFileElements(0, m_sFile), String(,))
        Assert.Equal({"Kiln run", "CX2020", "S6B812345", "3", "Kiln", "Air", ""}, {ti_F, ti_R, ti_S, ti_C, ti_1, ti_2, ti_3})
        ' Date and time parts are zero-padded to two digits, except ti_YYYY. ti_YY keeps only the
        ' last two digits of the year, e.g. "24".
        Assert.Equal({"11", "03", "24", "2024", "14", "00", "01"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' Lot number 12 appears unpadded in ti_L and ti_LL and zero-padded to three and four
        ' digits in ti_LLL ("012") and ti_LLLL ("0012"). The two batch levels fill ti_C1 and
        ' ti_C2, and the empty third level leaves ti_C3 empty.
        Assert.Equal({"Charge 7", "12", "12", "012", "0012", "Preheat", "Hold 1200", ""}, {ti_B, ti_L, ti_LL, ti_LLL, ti_LLLL, ti_C1, ti_C2, ti_C3})
        ' Row 1 is ti_B and row 55 is ti_R, so the rows come in a fixed order that these indexes
        ' depend on.
        Assert.Equal({"ti_B", "Charge 7"}, {dy_ar(1, 0), dy_ar(1, 1)})
        Assert.Equal({"ti_R", "CX2020"}, {dy_ar(55, 0), dy_ar(55, 1)})
    End Sub

    <Fact>
    Public Sub BatchInfoGivesNameLotLevelsAndTexts()
        Dim lFlag, lNo, lCommentCount As Integer, sName As String = "", sApp As String = "", sStartAction As String = "", sStartUser As String = "", sStopAction As String = ""
        ' sLevel3 starts as "x" so the test shows that the call overwrites it with the empty third
        ' level.
        Dim sStopUser As String = "", sLevel1 As String = "", sLevel2 As String = "", sLevel3 As String = "x"
        Dim dy_lst As List(Of cls_ListBatchData) = DllCXFileAccess.CXGetBatchInfo(0, m_sFile, lFlag, sName, lNo, sApp, sStartAction, sStartUser, sStopAction, sStopUser, sLevel1, sLevel2, sLevel3, lCommentCount)
        Assert.Equal(Of Object)({1, "Charge 7", 12, "Ceramics", "[REMOTE]", "Weber", "[KEY]", "Kraus", "Preheat", "Hold 1200", "", 2},
                                {lFlag, sName, lNo, sApp, sStartAction, sStartUser, sStopAction, sStopUser, sLevel1, sLevel2, sLevel3, lCommentCount})
        ' The list holds comments and texts side by side. The entry with comment number 0 is the
        ' one checked below for its batch text.
        Assert.Equal({1, 2, 0}, dy_lst.Select(Function(b) b.lBatchCommentNo))
        ' The comment second, 1710165607, is 6 s after the recorder start second 1710165601, which
        ' is the fourth row at 2 s spacing. The milliseconds, 250, come back in a separate field.
        Assert.Equal(Of Object)({"Kraus", "03/11/2024", "14:00:07", 1710165607L, 250L, 3}, {dy_lst(1).sbatchCoomentUser, dy_lst(1).sBatchCommentDate, dy_lst(1).sBatchCommentTime, dy_lst(1).lBatchCommentTimeInSec, dy_lst(1).lBatchCommentTimeInMSec, dy_lst(1).lBatchLotNoDigit})
        Assert.Equal({"1", "Ceramics", "Glaze firing"}, {dy_lst(2).lBatchTextNo.ToString, dy_lst(2).sBatchTextTitel, dy_lst(2).sbatchText})
    End Sub

    <Fact>
    Public Sub ChannelInfoGivesTheControlChannelItsType()
        Dim iChannelNo As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lyAxis, llinScl, llogMin, llogMax, lDataType As Integer, dMin, dMax As Double
        ' Index 3 addresses the fourth channel entry. This is the control channel 101, reported
        ' with type 3.
        DllCXFileAccess.CXGetChDataInfo(0, m_sFile, 3, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType)
        Assert.Equal(Of Object)({101S, "PV101", "LOOP1", "degC", 3, 1, 255, 0.0, 12000.0, 0, 0, 0, 0, 0},
                                {iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType})
        Dim dy_types As New List(Of Integer)
        ' Walking indexes 0 to 4 gives the file's channel order 1, 2, 3, 101, 31: three
        ' measurement channels (type 0), then the control channel (type 3), then the math channel
        ' (type 1).
        For k As Integer = 0 To 4
            DllCXFileAccess.CXGetChDataInfo(0, m_sFile, k, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType)
            dy_types.Add(lType)
        Next
        Assert.Equal({0, 0, 0, 3, 1}, dy_types)
    End Sub

    <Fact>
    Public Sub MeasDataExListsEveryValueScaledWithItsChannelAndTime()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DllCXFileAccess.CXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        ' 30 values are five channels times six rows.
        Assert.Equal(30, dy_lst.Count)
        ' Index 2 is channel 1 at row 2, so the list is ordered by channel first: all six rows of
        ' channel 1 come before channel 2.
        Dim dy_v As cls_ListMeasurementValues = dy_lst(2)
        ' Channel 1 has one decimal, so the stored 123.0 comes from a raw 1230 divided by 10^1.
        Assert.Equal(Of Object)({1, 0, 123.0, 124.0, 1, 1, "03/11/2024", "03/11/2024 14:00:05", "14:00:05.250", "14:00:05", "250", 1710165605L, 250L, 2, "CH01", "TI101", "degC"},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.ValueMax, dy_v.AlarmStatus, dy_v.DecPoint, dy_v.sDate, dy_v.sDateTime, dy_v.sTime, dy_v.sTimeEasy, dy_v.sTimeMsec,
                                 dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.MeasurementIndex, dy_v.sChannelName, dy_v.sChannelTAG, dy_v.sChannelUnit})
        ' dtDateTime drops the milliseconds, which stay available in sTimeMsec and lTimeInMSec.
        Assert.Equal(New Date(2024, 3, 11, 14, 0, 5), dy_v.dtDateTime)
        ' Values are rounded to six places because the divisions and powers of ten used in scaling
        ' do not give exact doubles.
        Dim fValues = Function(iChannel As Integer, bMax As Boolean) dy_lst.Where(Function(v) v.Channel = iChannel).Select(Function(v) Math.Round(If(bMax, v.ValueMax, v.ValueMin), 6))
        ' raw / 10 ^ decimals
        Assert.Equal({120.0, 121.5, 123, 122.5, 122, 121}, fValues(1, False))
        ' Channel 2 has two decimals, so -12.1 comes from a raw -1210.
        Assert.Equal({-12.0, -12.1, -12.3, -12.2, -12, -11.9}, fValues(2, True))
        Assert.Equal({119.5, 121, 122, 123, 123, 122.8}, fValues(101, False))
        ' kind 4: 10 ^ (raw / 1000)
        Assert.Equal({10.0, 100, 1, 0.1, 10, 100}, fValues(3, False))
        ' kind 3: raw / 4000 of the decades 0..4
        Assert.Equal({1000.0, 100, 1000, 10, 100, 100}, fValues(31, True))
        ' Channel 2 shows alarm status 2 in rows 1 to 3 only.
        Assert.Equal({0, 2, 2, 2, 0, 0}, dy_lst.Where(Function(v) v.Channel = 2).Select(Function(v) v.AlarmStatus))
        ' ChannelIndex is the position in the file's channel order, so channel 101 is at index 3
        ' regardless of its number.
        Assert.Equal({3}, dy_lst.Where(Function(v) v.Channel = 101).Select(Function(v) v.ChannelIndex).Distinct)
        ' The row times rise by 2 s from the recording start.
        Assert.Equal({"14:00:01.250", "14:00:03.250", "14:00:05.250", "14:00:07.250", "14:00:09.250", "14:00:11.250"}, sTime.Take(6))
        ' kind 3 with a decimal and a negative minimum (dryer.DAD): raw / 10 of -100.0..100.0 over the decades -3..1
        Dim sDryer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "dryer.DAD")
        ' The span of 200 covers 4 decades. Raw 1000 becomes 100.0, and -3 + (100 + 100) / 200 × 4
        ' = 1 gives 10^1 = 10. A raw -1000 gives 10^-3 = 0.001.
        Assert.Equal({0.001, 0.1, 1, 10}, DllCXFileAccess.CXGetMeasDataEx(0, sDryer, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, Nothing, False).Select(Function(v) Math.Round(v.ValueMin, 6)))
    End Sub

    <Fact>
    Public Sub MeasDataExFiltersChannelsAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Including {2, 31} and excluding the other three channels must give the same result. That
        ' result is 12 values, two channels times six rows.
        Dim dy_include As List(Of cls_ListMeasurementValues) = DllCXFileAccess.CXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2", "31"}, Nothing, False)
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DllCXFileAccess.CXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"1", "3", "101"}, False)
        For Each dy_lst As List(Of cls_ListMeasurementValues) In {dy_include, dy_exclude}
            ' ChannelIndex keeps the file position (2 → 1, 31 → 4), not the position among the
            ' kept channels. Channel 2's -12.34 comes from a raw -1234 with two decimals.
            Assert.Equal({"2:1:-12.34", "31:4:100"}, dy_lst.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & Math.Round(v.ValueMin, 6)))
            Assert.Equal(12, dy_lst.Count)
        Next
        ' With masking on, the first and last rows get sDate "DEMO" and value 0, while the middle
        ' rows keep their real data.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DllCXFileAccess.CXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing)
        Assert.Equal({"DEMO", "03/11/2024", "03/11/2024", "03/11/2024", "03/11/2024", "DEMO"}, dy_demo.Select(Function(v) v.sDate))
        Assert.Equal({0, 121.5, 123, 122.5, 122, 0}, dy_demo.Select(Function(v) v.ValueMin))
        ' dy_demo(1) is the second row, 2 s after the start, with the milliseconds dropped.
        Assert.Equal(New Date(2024, 3, 11, 14, 0, 3), dy_demo(1).dtDateTime)
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArraysScaledByFlag()
        Dim iValidNum As Integer = 6
        ' Positions 1 to 5 name the channels in file order. The other arrays use the same
        ' positions: channel 2 has two decimals and data type 1, position 3 has scale flag 4 and
        ' position 5 has flag 3.
        Dim sChIndex As String() = {"", "1", "2", "3", "101", "31", ""}
        Dim iDecPoint As Integer() = {0, 1, 2, 0, 1, 0}, lChannelDataType As Integer() = {0, 0, 1, 0, 0, 0}, lLinearScaleFlag As Integer() = {0, 0, 0, 4, 0, 3}
        ' Arrays are declared with upper bound iValidNum, so each holds 7 entries (0 to 6) for six
        ' rows.
        Dim sDate(iValidNum) As String, sTime(iValidNum) As String, sTimeEasy(iValidNum) As String, sTimeMsec(iValidNum) As String
        ' In the value arrays, row 0 receives the channel numbers and rows 1 to 6 the values. The
        ' second dimension uses the same positions as sChIndex.
        Dim dDatamin(iValidNum, 5) As Double, dDatamax(iValidNum, 5) As Double, sDataAlarmStatus(iValidNum, 5) As String
        ' These seed values sit in row 0; the call replaces sTime(0) with the first row time.
        sTime(0) = "50401250"
        sTimeEasy(0) = "03/11/2024"
        sTimeMsec(0) = "2000"
        DllCXFileAccess.CXGetMeasData(0, m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lLinearScaleFlag)
        ' Value row k matches time index k - 1. For example, dDatamin(3, 1) = 123 and sTime(2) =
        ' 14:00:05.250 both match the third row of the list form.
        Assert.Equal({"14:00:01.250", "14:00:03.250", "14:00:05.250", "14:00:07.250", "14:00:09.250", "14:00:11.250", "14:00:13.250"}, sTime)
        Assert.Equal({"03/11/2024", "14:00:05", "250"}, {sDate(2), sTimeEasy(2), sTimeMsec(2)})
        Dim fColumn = Function(dData As Double(,), iPos As Integer) Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dData(k, iPos), 6))
        Assert.Equal({1.0, 120, 121.5, 123, 122.5, 122, 121}, fColumn(dDatamin, 1))
        Assert.Equal({2.0, -12, -12.1, -12.3, -12.2, -12, -11.9}, fColumn(dDatamax, 2))
        Assert.Equal({3.0, 10, 100, 1, 0.1, 10, 100}, fColumn(dDatamin, 3))
        ' Column 4 is control channel 101, scaled by its one decimal.
        Assert.Equal({101.0, 120, 121.2, 122.5, 123, 123.2, 123}, fColumn(dDatamax, 4))
        ' Kind 3 stays raw here (the caller scales it with fkt_logvalue).
        Assert.Equal({31.0, 2000, 1000, 3000, 1000, 0, 2000}, fColumn(dDatamin, 5))
        ' Alarm status strings of channel 1 for value rows 1 to 4.
        Assert.Equal({"0", "1", "1", "0"}, Enumerable.Range(1, 4).Select(Function(k) sDataAlarmStatus(k, 1)))
    End Sub

    <Fact>
    Public Sub AlarmsSingleAndListWithEndAndAcknowledge()
        Dim dy_lst As List(Of cls_ListAlarmValues) = DllCXFileAccess.CXGetAlarmInfoEx(0, m_sFile, False)
        Dim dy_a As cls_ListAlarmValues = dy_lst(0)
        ' Start number 1 and end number 3 are row indexes: 14:00:03 and 14:00:07, 2 s per row.
        Assert.Equal(Of Object)({0, "CH01", 1, 1, "03/11/2024", "14:00:03", "14:00:03.250", 1710165603L, 3, "14:00:07", "14:00:07.250", 1710165607L},
                                {dy_a.alarmNo, dy_a.sAlarmChannelName, dy_a.lAlarmChannelNo, dy_a.lAlarmStartNo, dy_a.sAlarmStartDate, dy_a.sAlarmStartTime, dy_a.sAlarmStartTimeWithMsec, dy_a.lAlarmStartTimeInSec,
                                 dy_a.lAlarmEndNo, dy_a.sAlarmEndTime, dy_a.sAlarmEndTimeWithMsec, dy_a.lAlarmEndTimeInSec})
        Assert.Equal({1, 2, 31}, dy_lst.Select(Function(a) a.lAlarmChannelNo))
        Assert.Equal({"Absolute value High", "Absolute value Low", "Rate of change High"}, dy_lst.Select(Function(a) a.sAlarmType))
        Assert.Equal({"H", "L", "rH"}, dy_lst.Select(Function(a) a.sAlarmTypeShort))
        Assert.Equal({1, 2, 1234}, dy_lst.Select(Function(a) a.lAlarmLevel))
        Assert.Equal({"OFF", "ON", "OFF"}, dy_lst.Select(Function(a) a.sAlarmAction))
        ' The alarm still on at the end has end number -1 and an empty end date. It is the channel
        ' 2 alarm counted in lAlarmON.
        Assert.Equal({"3:03/11/2024", "-1:", "5:03/11/2024"}, dy_lst.Select(Function(a) a.lAlarmEndNo & ":" & a.sAlarmEndDate))
        Assert.Equal({"DEMO", "ON", "OFF"}, DllCXFileAccess.CXGetAlarmInfoEx(0, m_sFile).Select(Function(a) a.sAlarmAction))

        Dim lChannelNo, lStartNo, lLevel, lEndNo, lAckNo As Integer, sStartDate As String = "", sStartTime As String = "", sType As String = "", sTypeShort As String = "", sAction As String = ""
        Dim sEndDate As String = "", sEndTime As String = "", sAckDate As String = "", sAckTime As String = "", sAckAction As String = "", sAckUserFlag As String = ""
        ' Index 0 selects the first alarm. Unlike the list form, the single form returns the start
        ' and end times with milliseconds.
        DllCXFileAccess.CXGetAlarmInfo(0, m_sFile, 0, lChannelNo, lStartNo, sStartDate, sStartTime, sType, sTypeShort, lLevel, sAction, lEndNo, sEndDate, sEndTime, lAckNo, sAckDate, sAckTime, sAckAction, sAckUserFlag)
        Assert.Equal(Of Object)({1, 1, "03/11/2024", "14:00:03.250", "Absolute value High", "H", 1, "OFF", 3, "03/11/2024", "14:00:07.250", 2, "03/11/2024", "14:00:05.250", "Remote entry", "1"},
                                {lChannelNo, lStartNo, sStartDate, sStartTime, sType, sTypeShort, lLevel, sAction, lEndNo, sEndDate, sEndTime, lAckNo, sAckDate, sAckTime, sAckAction, sAckUserFlag})
    End Sub

    <Fact>
    Public Sub EventsSingleAndListWithTheirGroups()
        Dim dy_lst As List(Of cls_ListEvents) = DllCXFileAccess.CXGetEventInfoEx(0, m_sFile)
        Dim dy_e As cls_ListEvents = dy_lst(0)
        Assert.Equal(Of Object)({0, 1, 1, "Door closed", "Weber", 1, "Key entry", "03/11/2024", "14:00:03", "14:00:03.250", 1710165603L, 1710165603250L, "03/11/2024", "14:00:05.250", 1, "Kiln"},
                                {dy_e.EventNo, dy_e.lEventScanNo, dy_e.lEventMessageNo, dy_e.sEventStr, dy_e.sEventUser, dy_e.lEventUserInfo, dy_e.sEventActDataType, dy_e.sEventDate, dy_e.sEventTime,
                                 dy_e.sEventTimeWithMsec, dy_e.lTimeInSec, dy_e.lTimeInMSec, dy_e.sEventActDate, dy_e.sEventActTime, dy_e.lEventGroupID, dy_e.sEventGroupName})
        ' The remaining events belong to the second group.
        Assert.Equal({"Air"}, dy_lst.Skip(1).Select(Function(e) e.sEventGroupName))

        ' sUser starts as "x" so the test shows that an event without a user clears it.
        Dim lScanNo, lMessageNo, lGroupNo As Integer, sDate As String = "", sTime As String = "", sDataType As String = "", sStr As String = "", sUser As String = "x"
        ' Index 1 is the second event. Its group number 2 matches the group "Air" in the list
        ' form.
        DllCXFileAccess.CXGetEventInfo(0, m_sFile, 1, lScanNo, sDate, sTime, sDataType, lMessageNo, sStr, sUser, lGroupNo)
        Assert.Equal(Of Object)({4, "03/11/2024", "14:00:09", "Communication entry", 4, "Fan check", "", 2}, {lScanNo, sDate, sTime, sDataType, lMessageNo, sStr, sUser, lGroupNo})
    End Sub

    <Fact>
    Public Sub ControlModeRecordsGiveTheLoopStatesOfAnOpenFile()
        Dim lHandle As Integer
        ' The test expects 0 and a handle in lHandle. The handle then replaces the leading 0 of
        ' the other calls, and the path is passed empty.
        Assert.Equal(0, DllCXFileAccess.DllCXopenReadFile(m_sFile, lHandle))
        Dim dy_rec As New List(Of Object())
        For k As Integer = 0 To 1
            Dim lDataNo, lLoopNo As Integer, sDate As String = "", sTime As String = "", sProgRun As String = "", sHold As String = "", sWait As String = "", sAdv As String = ""
            Dim sProgExsit As String = "", sRun As String = "", sChangeMode As String = "", sStatus As String = "", sTag As String = "", sComment As String = "", sRemote As String = ""
            DllCXFileAccess.CXGetCtrlModeInfo(lHandle, "", k, lDataNo, sDate, sTime, sProgRun, sHold, sWait, sAdv, sProgExsit, lLoopNo, sRun, sChangeMode, sStatus, sTag, sComment, sRemote)
            dy_rec.Add({lDataNo, sDate, sTime, sProgRun, sHold, sWait, sAdv, sProgExsit, lLoopNo, sRun, sChangeMode, sStatus, sTag, sComment, sRemote})
        Next
        ' The handle is closed before the asserts, so a failing assert does not leave the file
        ' open.
        DllCXFileAccess.DllCXcloseReadFile(lHandle)
        ' Record 1 is the hold at data number 3, the fourth row at 14:00:07.250.
        Assert.Equal(New Object() {3, "03/11/2024", "14:00:07.250", "ON", "ON", "OFF", "OFF", "ON", 1, "ON", "2", "1", "LOOP1", "Hold on", "ON"}, dy_rec(1))
        Assert.Equal(New Object() {0, "03/11/2024", "14:00:01.250", "ON", "OFF", "OFF", "OFF", "ON", 1, "ON", "0", "0", "LOOP1", "Program start", "OFF"}, dy_rec(0))
    End Sub

    <Fact>
    Public Sub PVEventsGiveOnOffTypeAndKind()
        Dim dy_ev As New List(Of String)
        For k As Integer = 0 To 1
            ' sOffDate and sOffTime start as "x" so the second, still-open event shows that the
            ' call clears them.
            Dim lOnNo, lOffNo, lLevel, lLoopNo As Integer, sOnDate As String = "", sOnTime As String = "", sOffDate As String = "x", sOffTime As String = "x", sType As String = "", sKind As String = ""
            DllCXFileAccess.CXGetTPVEventInfo(0, m_sFile, k, lOnNo, sOnDate, sOnTime, lOffNo, sOffDate, sOffTime, sType, lLevel, lLoopNo, sKind)
            dy_ev.Add(String.Join("|", lOnNo, sOnDate, sOnTime, lOffNo, sOffDate, sOffTime, sType, lLevel, lLoopNo, sKind))
        Next
        ' The time event has no off record: off number -1 with empty off date, time and type.
        Assert.Equal({"1|03/11/2024|14:00:03.250|4|03/11/2024|14:00:09.250|Absolute value High|1|1|PV event", "2|03/11/2024|14:00:05.250|-1||||2|1|Time event"}, dy_ev)
    End Sub

    <Fact>
    Public Sub GroupsListTheirChannelNumbers()
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        ' Each group's channel numbers come back as one comma-separated string with a trailing
        ' comma.
        DllCXFileAccess.CXGetGroupInfo(0, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        Assert.Equal({"Kiln", "Air"}, arGroupName)
        Assert.Equal({2, 3}, arGroupChannelCount)
        Assert.Equal({"1,101,", "2,3,31,"}, arGroupChannel)
    End Sub

    <Fact>
    Public Sub TimeDisplaySplitsRecorderSeconds()
        Dim sDateTime As String = "", sDate As String = "", sTime As String = "", sTimeEasy As String = "", sTimeMsec As String = ""
        ' The call returns the Date without milliseconds and fills the strings. Milliseconds 42
        ' are zero-padded to "042" in the time strings.
        Assert.Equal(New Date(2024, 3, 11, 14, 0, 5), DllCXFileAccess.DisplayTimeCX(1710165605, 42, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec))
        Assert.Equal({"03/11/2024 14:00:05.042", "03/11/2024", "14:00:05.042", "14:00:05", "042"}, {sDateTime, sDate, sTime, sTimeEasy, sTimeMsec})
    End Sub

End Class
