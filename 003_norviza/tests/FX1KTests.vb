Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The FX1K reader on the made-up recording stubs/recordings/kiln.DAD (through the FX1K stand-in):
''' an FX1012 with channels 1 (short, 1 decimal), 2 (long, blank tag), 3 (short, log kind 5, 2
''' decimals) and the math channel 101 (short, log kind 3 over 0..2000 and decades 1..3), four rows
''' of min:max pairs 2 s apart from 2024-03-01 22:15:00.250 (recorder second 1709331300). The DX
''' Advanced recording boiler.DAD is the other device kind of the routing.
''' </summary>
Public Class FX1KTests

    ''' <summary>
    ''' This is the same recordings folder as the DX tests. The sibling recordings boiler.DAD and
    ''' dryer.DAD are read from it as well.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "kiln.DAD")

    Public Sub New()
        ' The invariant culture fixes date and decimal formatting so the expected strings hold on
        ' any machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub DeviceTypeRoutesFX1KFilesOnlyAndNeverThrows()
        ' lCRCStatus starts at 9 so the assertion proves the call overwrites it with 0.
        Dim sDeviceType As String = "", sFileMessage As String = "", lCRCStatus As Integer = 9
        ' FX1KDeviceTypIfFX1k returns True for this FX1012 file and fills the device type, file
        ' message and CRC status along the way.
        Assert.True(DllFX1KFileAccess.FX1KDeviceTypIfFX1k(0, m_sFile, sDeviceType, sFileMessage, lCRCStatus))
        Assert.Equal(Of Object)({"FX1012", "Kiln run", 0}, {sDeviceType, sFileMessage, lCRCStatus})
        ' The other device's recording returns False but still reports its device type, so a
        ' caller can route the file to another reader.
        Assert.False(DllFX1KFileAccess.FX1KDeviceTypIfFX1k(0, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "boiler.DAD"), sDeviceType))
        Assert.Equal("DX1006", sDeviceType)
        ' A missing file returns False instead of throwing. The literals passed for ByRef
        ' parameters are copied into temporaries, so nothing is written back.
        Assert.False(DllFX1KFileAccess.FX1KDeviceTypIfFX1k(0, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "missing.DAD"), "", "", 0))
    End Sub

    <Fact>
    Public Sub FileInfoListsTheHeaderAndReturnsItsFields()
        Dim dy_lst As New ListBox
        ' Like the DX reader, this fills the list and also returns a name/value table cast from
        ' Object.
        Dim dy_ar As String(,) = CType(DllFX1KFileAccess.fkt_ReadFX1KFileInfo(m_sFile, dy_lst), String(,))
        ' Unlike the DX header, no batch lines are listed. A stop action with no text appears as
        ' UNKNOWN- followed by its code.
        Assert.Equal({"File Type: " & vbTab & "Display data", "Device Type: " & vbTab & "FX1012", "Serial No: " & vbTab & "F2B118765", "File Message: " & vbTab & "Kiln run",
                      "Meas. Ch. Count: " & vbTab & "3", "Math Ch. Count: " & vbTab & "1", "Ext. Ch. Count: " & vbTab & "0", "Sampling Int.: " & vbTab & "2000", "Data Count: " & vbTab & "4",
                      "Start Time: " & vbTab & "03/01/2024 22:15:00.250", "End Time: " & vbTab & "03/01/2024 22:15:06.250", "Trigger: " & vbTab & "03/01/2024 22:15:04.250",
                      "Time Correct.: " & vbTab & "1", "Started by: " & vbTab & "[REMOTE] Ross", "Stopped by: " & vbTab & "[UNKNOWN-7] Lee", "Group Name: " & vbTab & "Kiln - Heat",
                      "Alarm Num.: " & vbTab & "4", "Event Num.: " & vbTab & "3"}, dy_lst.Items.Cast(Of String))
        ' Row 12 holds the end time without date or milliseconds.
        Assert.Equal({"sEndTimeEasy", "22:15:06"}, {dy_ar(12, 0), dy_ar(12, 1)})
        ' The table has 20 rows.
        Assert.Equal(20, dy_ar.GetLength(0))

        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = ""
        Dim sSampleRate As String = "", sTimeCorrect As String = "", sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = ""
        Dim sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = "", sStartingCond As String = "", sDividingCond As String = ""
        Dim sGroupName As String = "", sStartDate As String = "", sStartTimeMsec As String = "", sStartTimeEasy As String = "", sEndTimeEasy As String = ""
        ' lUserInfo starts at 9 so the 0 asserted later proves the call writes it.
        Dim lCRCStatus, lMeas, lMath, lExt, lValid, lTriggerNo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels As Integer, lUserInfo As Integer = 9
        ' All header fields come back through ByRef arguments in a fixed order. The FX1K form
        ' takes a leading 0 argument and splits the start time into date, time with milliseconds
        ' and time only.
        DllFX1KFileAccess.FX1KGetInfo(0, m_sFile, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeas, lMath, lExt, lValid, sStartTime, sEndTime, sSampleRate,
                                      sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy,
                                      sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels,
                                      sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy)
        ' Start and stop users come back separately from their bracketed actions, which the header
        ' list joins into one line.
        Assert.Equal({"03/01/2024", "22:15:00.250", "22:15:00", "03/01/2024", "22:15:04.250", "Ross", "[REMOTE]", "Lee", "[UNKNOWN-7]", "1", "3"},
                     {sStartDate, sStartTimeMsec, sStartTimeEasy, sTriggerDate, sTriggerTime, sStartUser, sStartedBy, sStopUser, sStoppedBy, sStartingCond, sDividingCond})
        ' The CRC status is 0, and the channel counts 3, 1 and 0 agree with the header list.
        Assert.Equal({0, 3, 1, 0, 4, 2, 0, 2, 2, 4, 3, 1, 1, 4},
                     {lCRCStatus, lMeas, lMath, lExt, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' Seeding ti_3 shows that the third group tag is cleared when the file has only two
        ' groups.
        mod_globalvariable.ti_3 = "left over"
        ' FX1KGetFileElements sets the shared ti_ report tags as a side effect and returns them as
        ' a name/value table.
        Dim dy_ar As String(,) = CType(DllFX1KFileAccess.FX1KGetFileElements(0, m_sFile), String(,))
        Assert.Equal({"Kiln run", "FX1012", "F2B118765", "3", "Kiln", "Heat", ""}, {ti_F, ti_R, ti_S, ti_C, ti_1, ti_2, ti_3})
        ' 22:15:00.250 gives "00" for the seconds, because milliseconds are dropped.
        Assert.Equal({"01", "03", "24", "2024", "22", "15", "00"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' The batch name, the lot number 7 padded to four widths, and the three batch comments.
        Assert.Equal({"Kiln B", "7", "07", "007", "0007", "Load 1", "Check", "Unload"}, {ti_B, ti_L, ti_LL, ti_LLL, ti_LLLL, ti_C1, ti_C2, ti_C3})
        ' The table's row order differs from the tag order asserted above: row 1 is the batch
        ' name.
        Assert.Equal({"ti_B", "Kiln B"}, {dy_ar(1, 0), dy_ar(1, 1)})
        Assert.Equal({"ti_R", "FX1012"}, {dy_ar(55, 0), dy_ar(55, 1)})
    End Sub

    <Fact>
    Public Sub BatchInfoGivesNameLotCommentsAndTexts()
        Dim lFlag, lNo As Integer, sName As String = "", sApp As String = "", sC1 As String = "", sC2 As String = "", sC3 As String = "", sStartAction As String = ""
        ' sT3 starts as "kept" to prove that a missing third text leaves the argument untouched.
        Dim sStartUser As String = "", sStopAction As String = "", sStopUser As String = "", sT1 As String = "", sT2 As String = "", sT3 As String = "kept", s As String = ""
        Dim sU1 As String = "", sTime1 As String = "", sU3 As String = "", sTime3 As String = ""
        ' FX1KGetBatchInfo fills the batch header through ByRef arguments and returns one list
        ' entry per comment and per text; s absorbs the fields not checked.
        Dim dy_lst As List(Of cls_ListBatchData) = DllFX1KFileAccess.FX1KGetBatchInfo(0, m_sFile, lFlag, sName, lNo, sApp, sC1, sC2, sC3, sStartAction, sStartUser, sStopAction, sStopUser,
                                                                                       sT1, sT2, sT3, s, s, s, s, s, sU1, sTime1, s, s, sU3, sTime3)
        Assert.Equal(Of Object)({1, "Kiln B", 7, "Product", "Load 1", "Check", "Unload", "[REMOTE]", "Ross", "[UNKNOWN-7]", "Lee", "Tiles", "K2", "kept"},
                                {lFlag, sName, lNo, sApp, sC1, sC2, sC3, sStartAction, sStartUser, sStopAction, sStopUser, sT1, sT2, sT3})
        ' Comment users and times come back to the second. The third comment, at 22:15:06, is
        ' start + 6 s.
        Assert.Equal({"Ross", "03/01/2024 22:15:00", "Lee", "03/01/2024 22:15:06"}, {sU1, sTime1, sU3, sTime3})
        ' Comments come first, numbered 1 to 3, followed by the texts with comment number 0.
        Assert.Equal({1, 2, 3, 0, 0}, dy_lst.Select(Function(b) b.lBatchCommentNo))
        ' The second comment at 22:15:04 gives 1709331300 + 4 seconds. lBatchCommentTimeInMSec
        ' holds only the 250 ms part.
        Assert.Equal(Of Object)({"Lee", "03/01/2024", "22:15:04", 1709331304L, 250L, 3}, {dy_lst(1).sbatchCoomentUser, dy_lst(1).sBatchCommentDate, dy_lst(1).sBatchCommentTime, dy_lst(1).lBatchCommentTimeInSec, dy_lst(1).lBatchCommentTimeInMSec, dy_lst(1).lBatchLotNoDigit})
        ' Entry 4 is the second text, with its title and body.
        Assert.Equal({"2", "Oven", "K2"}, {dy_lst(4).lBatchTextNo.ToString, dy_lst(4).sBatchTextTitel, dy_lst(4).sbatchText})
    End Sub

    <Fact>
    Public Sub ChannelInfoOfOneChannelAndOfAll()
        Dim iChannelNo As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lyAxis, llinScl, llogMin, llogMax, lDataType As Integer, dMin, dMax As Double
        ' The FX1K form also returns the data type. The index 2 is zero-based and selects channel
        ' 3.
        DllFX1KFileAccess.FX1KGetChDataInfo(0, m_sFile, 2, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType)
        ' llinScl carries log kind 5, and the two decimals come from the file.
        Assert.Equal(Of Object)({3S, "CH03", "PT103", "Pa", 0, 2, 16711680, -2000.0, 2000.0, 1, 5, -2, 2, 0},
                                {iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax, lDataType})

        Dim dy_lst As List(Of cls_ListChannelInfo) = DllFX1KFileAccess.FX1KGetChDataInfoEx(0, m_sFile)
        ' Measured channels come first, then math channel 101.
        Assert.Equal({1, 2, 3, 101}, dy_lst.Select(Function(c) c.iChannelNo))
        Assert.Equal({0, 0, 0, 1}, dy_lst.Select(Function(c) c.iChannelType))
        Dim dy_c As cls_ListChannelInfo = dy_lst(1)
        ' A blank tag falls back to the channel name.
        Assert.Equal(Of Object)({"CH02", "CH02", "CH02", "rpm", 1, 0, 0.0, 3000.0, 0}, {dy_c.sChannelName, dy_c.sChannelTag, dy_c.sChannelTagComment, dy_c.sChannelUnit, dy_c.iChannelDataType, dy_c.iChannelDecPoint, dy_c.dChannelMin, dy_c.dChannelMax, dy_c.iChannellinScl})
    End Sub

    <Fact>
    Public Sub MeasDataExListsEveryValueScaledWithItsChannelAndTime()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' With no filters and masking off, every channel and every row is returned.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DllFX1KFileAccess.FX1KGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        ' 16 = 4 channels × 4 rows.
        Assert.Equal(16, dy_lst.Count)
        Dim dy_v As cls_ListMeasurementValues = dy_lst(2)
        ' Index 2 is channel 1's third row: 1709331300 + 2 × 2 s.
        Assert.Equal(Of Object)({1, 0, 820.0, 823.0, 1, 1, "03/01/2024", "03/01/2024 22:15:04", "22:15:04.250", "22:15:04", "250", 1709331304L, 250L, 2, "CH01"},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.ValueMax, dy_v.AlarmStatus, dy_v.DecPoint, dy_v.sDate, dy_v.sDateTime, dy_v.sTime, dy_v.sTimeEasy, dy_v.sTimeMsec, dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.MeasurementIndex, dy_v.sChannelName})
        ' The tag may come back padded with null characters or spaces, so it is trimmed before
        ' comparing.
        Assert.Equal("TC101", dy_v.sChannelTAG.TrimEnd(vbNullChar, " "c))
        ' dtDateTime is kept to the second.
        Assert.Equal(New Date(2024, 3, 1, 22, 15, 4), dy_v.dtDateTime)
        Dim fValues = Function(iChannel As Integer, bMax As Boolean) dy_lst.Where(Function(v) v.Channel = iChannel).Select(Function(v) Math.Round(If(bMax, v.ValueMax, v.ValueMin), 6))
        ' raw / 10 ^ decimals
        Assert.Equal({800.0, 810, 820, 815}, fValues(1, False))
        ' Channel 2 has no decimals, so its raw maxima pass through unchanged.
        Assert.Equal({1250.0, 1310, 1400, 1230}, fValues(2, True))
        ' kind 5: 10 ^ (raw / 1000) / 10 ^ decimals
        Assert.Equal({1.0, 10, 0.1, 1}, fValues(3, False))
        Assert.Equal({10.0, 10, 1, 1}, fValues(3, True))
        ' kind 3: raw / 2000 of the decades 1..3
        Assert.Equal({10.0, 100, 1000, 100}, fValues(101, False))
        ' The caller's time array is refilled with one entry per row, 2 s apart.
        Assert.Equal({"22:15:00.250", "22:15:02.250", "22:15:04.250", "22:15:06.250"}, sTime.Take(4))
        ' kind 3 with a decimal and a negative minimum (dryer.DAD): raw / 10 of -100.0..100.0 over the decades -3..1
        Dim sDryer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "dryer.DAD")
        ' Only channel 2 of the dryer recording is read. The bottom of the span maps to 10^-3 =
        ' 0.001 and the top to 10^1 = 10, so 0, in the middle, gives 10^(-3 + 2) = 0.1.
        Assert.Equal({0.001, 0.1, 1, 10}, DllFX1KFileAccess.FX1KGetMeasDataEx(0, sDryer, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, Nothing, False).Select(Function(v) Math.Round(v.ValueMin, 6)))
    End Sub

    <Fact>
    Public Sub MeasDataExFiltersChannelsAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' The include list keeps channels 2 and 101.
        Dim dy_include As List(Of cls_ListMeasurementValues) = DllFX1KFileAccess.FX1KGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2", "101"}, Nothing, False)
        ' Excluding channels 1 and 3 leaves the same two channels, 2 and 101.
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DllFX1KFileAccess.FX1KGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"1", "3"}, False)
        For Each dy_lst As List(Of cls_ListMeasurementValues) In {dy_include, dy_exclude}
            ' ChannelIndex keeps the position in the full list. ValueMin is turned into text by
            ' concatenation, so the constructor's culture fixes its format.
            Assert.Equal({"2:1:1200", "101:3:10"}, dy_lst.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & v.ValueMin))
            ' 8 = 2 channels × 4 rows.
            Assert.Equal(8, dy_lst.Count)
        Next
        ' The exclude list wins over the include list.
        Assert.Equal({1, 3, 101}, DllFX1KFileAccess.FX1KGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, {"2"}, False).Select(Function(v) v.Channel).Distinct)
        ' With the default masking only the first of the four rows is masked, with date "DEMO" and
        ' value 0.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DllFX1KFileAccess.FX1KGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing)
        Assert.Equal({"DEMO", "03/01/2024", "03/01/2024", "03/01/2024"}, dy_demo.Select(Function(v) v.sDate))
        Assert.Equal({0, 810, 820, 815}, dy_demo.Select(Function(v) v.ValueMin))
        ' The row after the mask keeps its real time, start + 2 s.
        Assert.Equal(New Date(2024, 3, 1, 22, 15, 2), dy_demo(1).dtDateTime)
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArraysScaledByFlag()
        Dim iValidNum As Integer = 4
        Dim sChIndex As String() = {"", "1", "2", "3", "101", ""}
        ' The per-column inputs are the decimals, the data type (1 for the long channel 2) and the
        ' log kind (5 for channel 3, 3 for channel 101).
        Dim iDecPoint As Integer() = {0, 1, 0, 2, 0}, lChannelDataType As Integer() = {0, 0, 1, 0, 0}, lLinearScaleFlag As Integer() = {0, 0, 0, 5, 3}
        ' Sized to the samples: a time per sample, and a data row per sample after the channel row.
        Dim sDate(iValidNum - 1) As String, sTime(iValidNum - 1) As String, sTimeEasy(iValidNum - 1) As String, sTimeMsec(iValidNum - 1) As String
        ' The data and alarm arrays have a row 0 for channel numbers plus one row per sample.
        Dim dDatamin(iValidNum, 4) As Double, dDatamax(iValidNum, 4) As Double, sDataAlarmStatus(iValidNum, 4) As String
        ' 22 × 3,600,000 + 15 × 60,000 + 250 = 80,100,250 ms of the day. The date and the 2000 ms
        ' step are seeded below.
        sTime(0) = "80100250"
        sTimeEasy(0) = "03/01/2024"
        sTimeMsec(0) = "2000"
        ' The call overwrites all four time arrays and fills the data and alarm arrays column by
        ' column.
        DllFX1KFileAccess.FX1KGetMeasData(0, m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lLinearScaleFlag)
        ' Because the time arrays hold exactly four entries, the whole array is compared.
        Assert.Equal({"22:15:00.250", "22:15:02.250", "22:15:04.250", "22:15:06.250"}, sTime)
        Assert.Equal({"03/01/2024", "22:15:04", "250"}, {sDate(2), sTimeEasy(2), sTimeMsec(2)})
        Dim fColumn = Function(dData As Double(,), iPos As Integer) Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dData(k, iPos), 6))
        Assert.Equal({1.0, 800, 810, 820, 815}, fColumn(dDatamin, 1))
        Assert.Equal({2.0, 1250, 1310, 1400, 1230}, fColumn(dDatamax, 2))
        ' Kind 5 is already exponentiated in the array form, unlike kind 3.
        Assert.Equal({3.0, 1, 10, 0.1, 1}, fColumn(dDatamin, 3))
        Assert.Equal({3.0, 10, 10, 1, 1}, fColumn(dDatamax, 3))
        ' Kind 3 stays raw here (the caller scales it with fkt_logvalue).
        Assert.Equal({101.0, 0, 1000, 2000, 1000}, fColumn(dDatamin, 4))
        ' Alarm status comes back as text per sample row in column 1. The third row, status 1,
        ' matches AlarmStatus 1 of the list entry at 22:15:04.
        Assert.Equal({"0", "1", "1", "0"}, Enumerable.Range(1, 4).Select(Function(k) sDataAlarmStatus(k, 1)))
    End Sub

    <Fact>
    Public Sub AlarmsSingleAndListWithTheirCodeTables()
        ' False disables the DEMO masking.
        Dim dy_lst As List(Of cls_ListAlarmValues) = DllFX1KFileAccess.FX1KGetAlarmInfoEx(0, m_sFile, False)
        Dim dy_a As cls_ListAlarmValues = dy_lst(0)
        ' Each entry carries a single time, so the end date and time repeat the start: row 1,
        ' start + 2 s.
        Assert.Equal(Of Object)({"CH01", 1, 1, "03/01/2024", "22:15:02", "22:15:02.250", 1709331302L, "03/01/2024", "22:15:02", 1709331302L},
                                {dy_a.sAlarmChannelName, dy_a.lAlarmChannelNo, dy_a.lAlarmStartNo, dy_a.sAlarmStartDate, dy_a.sAlarmStartTime, dy_a.sAlarmStartTimeWithMsec, dy_a.lAlarmStartTimeInSec, dy_a.sAlarmEndDate, dy_a.sAlarmEndTime, dy_a.lAlarmEndTimeInSec})
        ' Entries keep the file's order, not channel order, so 101 comes before 3.
        Assert.Equal({1, 2, 101, 3}, dy_lst.Select(Function(a) a.lAlarmChannelNo))
        ' An alarm code with no text gives an empty type and short type, with level 0.
        Assert.Equal({"Absolute value High", "Rate of change Low", "Delay Low", ""}, dy_lst.Select(Function(a) a.sAlarmType))
        Assert.Equal({"H", "rL", "tL", ""}, dy_lst.Select(Function(a) a.sAlarmTypeShort))
        Assert.Equal({1, 4, 1234, 0}, dy_lst.Select(Function(a) a.lAlarmLevel))
        ' Each entry's action is mapped to ON, ACK, OFF or UNKNOWN.
        Assert.Equal({"ON", "ACK", "OFF", "UNKNOWN"}, dy_lst.Select(Function(a) a.sAlarmAction))
        ' With the default masking only the first alarm's action becomes "DEMO"; the DX reader
        ' masks the channel name instead.
        Assert.Equal({"DEMO", "ACK", "OFF", "UNKNOWN"}, DllFX1KFileAccess.FX1KGetAlarmInfoEx(0, m_sFile).Select(Function(a) a.sAlarmAction))

        Dim lChannelNo, lStartNo, lLevel As Integer, sDate As String = "", sTime As String = "", sType As String = "", sTypeShort As String = "", sAction As String = ""
        ' Index 2 is the third alarm: row 3 is start + 6 s, returned with milliseconds.
        DllFX1KFileAccess.FX1KGetAlarmInfo(0, m_sFile, 2, lChannelNo, lStartNo, sDate, sTime, sType, sTypeShort, lLevel, sAction)
        Assert.Equal(Of Object)({101, 3, "03/01/2024", "22:15:06.250", "Delay Low", "tL", 1234, "OFF"}, {lChannelNo, lStartNo, sDate, sTime, sType, sTypeShort, lLevel, sAction})
    End Sub

    <Fact>
    Public Sub EventsSingleAndListWithTheirEntryTable()
        Dim dy_lst As List(Of cls_ListEvents) = DllFX1KFileAccess.FX1KGetEventInfoEx(0, m_sFile)
        Dim dy_e As cls_ListEvents = dy_lst(0)
        ' Scan 1 is start + 2 s. lTimeInMSec is the full time in milliseconds, and the act time
        ' equals the header trigger.
        Assert.Equal(Of Object)({0, 1, 1, "Door closed", "Ross", 2, "03/01/2024", "22:15:02", "22:15:02.250", 1709331302L, 1709331302250L, "03/01/2024", "22:15:04.250", "ALL"},
                                {dy_e.EventNo, dy_e.lEventScanNo, dy_e.lEventMessageNo, dy_e.sEventStr, dy_e.sEventUser, dy_e.lEventUserInfo, dy_e.sEventDate, dy_e.sEventTime, dy_e.sEventTimeWithMsec, dy_e.lTimeInSec, dy_e.lTimeInMSec, dy_e.sEventActDate, dy_e.sEventActTime, dy_e.sEventGroupName})
        ' The FX1K reader has its own table of entry kinds, and kinds without text give "unknown".
        Assert.Equal({"Remote entry", "Communication entry", "unknown"}, dy_lst.Select(Function(e) e.sEventActDataType))

        ' sUser starts as "x" to show the call clears it when the event carries no user.
        Dim lScanNo, lMessageNo, lUserInfo As Integer, sDate As String = "", sTime As String = "", sDataType As String = "", sStr As String = "", sUser As String = "x", sActDate As String = "", sActTime As String = ""
        ' The single form also returns act date and time. For this event the act time equals its
        ' own scan time, start + 6 s, rather than the trigger.
        DllFX1KFileAccess.FX1KGetEventInfo(0, m_sFile, 2, lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActDate, sActTime, "")
        Assert.Equal(Of Object)({3, "03/01/2024", "22:15:06", "unknown", 5, 9, "Fire on", "", "22:15:06.250"}, {lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActTime})
    End Sub

    <Fact>
    Public Sub GroupsListTheirChannelNumbers()
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        ' Like the DX reader, the groups come back as three parallel arrays allocated by the call.
        DllFX1KFileAccess.FX1KGetGroupInfo(0, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        Assert.Equal({"Kiln", "Heat"}, arGroupName)
        Assert.Equal({2, 2}, arGroupChannelCount)
        ' The second group mixes measured channel 3 with math channel 101, each list ending in a
        ' comma.
        Assert.Equal({"1,2,", "3,101,"}, arGroupChannel)
    End Sub

End Class
