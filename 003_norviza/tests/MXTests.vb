Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The MX reader on the made-up recording stubs/recordings/furnace.MXD (through the MX stand-in):
''' channels 1 (short, 2 decimals), 2 (long, 1 decimal) and 5 (float), rows 1.5 s apart from
''' 2024-03-15 10:00:00.250.
''' </summary>
Public Class MXTests

    ''' <summary>
    ''' The recording is looked up next to the test assembly, so it has to be copied into a
    ''' "recordings" folder of the build output for every test to find it.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "furnace.MXD")

    Public Sub New()
        ' xUnit builds a new instance for each test, so this runs before every test. It fixes the
        ' culture so that the MM/dd/yyyy dates and the "." decimal separator in the asserted
        ' strings do not depend on the machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FileInfoListsTheHeaderAndReturnsItsFields()
        Dim dy_lst As New ListBox
        ' Two views of one header come back. The ListBox gets "label, tab, value" lines. The
        ' returned object is a two-column name/value table, with the name in column 0 and the
        ' value in column 1.
        Dim dy_ar As String(,) = CType(DllMXFileAccess.fkt_ReadMXFileInfo(m_sFile, dy_lst), String(,))
        Assert.Equal("File Type: " & vbTab & "DATA", dy_lst.Items(0))
        Assert.Contains("Serial No: " & vbTab & "S5E01234", dy_lst.Items.Cast(Of String))
        Assert.Contains("Start Time: " & vbTab & "03/15/2024 10:00:00.250", dy_lst.Items.Cast(Of String))
        Assert.Contains("Group Name: " & vbTab & "Furnace - Utility", dy_lst.Items.Cast(Of String))
        Assert.Equal({"sDeviceType", "MX100"}, {dy_ar(1, 0), dy_ar(1, 1)})
        ' The end time is derived from the start. Six rows 1500 ms apart span five intervals:
        ' 10:00:00.250 + 5 × 1.5 s = 10:00:07.750.
        Assert.Equal({"3", "1500", "6", "03/15/2024 10:00:07.750"}, {dy_ar(6, 1), dy_ar(7, 1), dy_ar(8, 1), dy_ar(11, 1)})

        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileStatus As String = "", sPost As String = ""
        Dim sFileMessage As String = "", sValidDataCount As String = "", sStartDate As String = "", sEndDate As String = "", sSampleRate As String = ""
        Dim sStartReason As String = "", sStopReason As String = "", sCreator As String = "", sGroupName As String = ""
        Dim sStartTimeMsec As String = "", sEndTimeMsec As String = "", sStartTimeEasy As String = "", sStartTimeInSec As String = ""
        Dim lCRCStatus, lMeasChannelCount, lValidDataCount, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lUserFlag, lUnitNum As Integer
        ' Every result comes back through ByRef arguments, so each one must be a variable. The
        ' literal 0 and "" slots only fill positions.
        DllMXFileAccess.MXGetInfo(0, m_sFile, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileStatus, sPost, sFileMessage, lMeasChannelCount,
                                  lValidDataCount, sValidDataCount, sStartDate, sEndDate, sSampleRate, sStartReason, sStopReason, sCreator,
                                  lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lUserFlag, lUnitNum, sStartTimeMsec, sEndTimeMsec,
                                  0, sStartTimeEasy, "", sStartTimeInSec)
        ' The start is asserted three ways. sStartTimeInSec holds whole seconds, sStartTimeMsec
        ' keeps the .250, and sStartTimeEasy drops it.
        Assert.Equal({"DATA", "MX100", "S5E01234", "Furnace run 7", "Normal", "1500", "03/15/2024", "10:00:00.250", "10:00:00", "1710496800", "Furnace - Utility"},
                     {sFileType, sDeviceType, sSerialNo, sFileMessage, sFileStatus, sSampleRate, sStartDate, sStartTimeMsec, sStartTimeEasy, sStartTimeInSec, sGroupName})
        Assert.Equal({3, 6, 2, 2, 2, 1}, {lMeasChannelCount, lValidDataCount, lGroupNum, lChInGrpNum, lEventNum, lUnitNum})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' A non-empty value is planted first. The "" expected below then proves that
        ' MXGetFileElements overwrites ti_C rather than leaving it as it was.
        mod_globalvariable.ti_C = "left over"
        Dim dy_ar As String(,) = CType(DllMXFileAccess.MXGetFileElements(0, m_sFile), String(,))
        ' The asserts expect the group name "Furnace - Utility" split across ti_1 and ti_2, with
        ' the unused ti_3 left empty.
        Assert.Equal({"Furnace run 7", "MX100", "S5E01234", "Furnace", "Utility", "", ""}, {ti_F, ti_R, ti_S, ti_1, ti_2, ti_3, ti_C})
        ' Seconds come out as "00" because the start's 250 ms are not carried into ti_SS.
        Assert.Equal({"15", "03", "24", "2024", "10", "00", "00"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        Assert.Equal({"ti_F", "Furnace run 7"}, {dy_ar(10, 0), dy_ar(10, 1)})
    End Sub

    <Fact>
    Public Sub ChannelsGroupsAlarmSettingsAndMarks()
        Dim iChannelNo As Short, sComment As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor As Integer, dMin, dMax, dOriginMin, dOriginMax, dRangeMin, dRangeMax As Double
        ' The index 2 picks the third channel in file order, which is channel number 5. That is
        ' the float channel with data type 260 and no decimals.
        DllMXFileAccess.MXGetChDataInfo(0, m_sFile, 2, iChannelNo, sComment, sTag, sUnit, lType, lDec, lColor, dMin, dMax, dOriginMin, dOriginMax, dRangeMin, dRangeMax)
        Assert.Equal(Of Object)({5S, "Flow", "FI105", "l/min", 260, 0, 0.0, 100.0}, {iChannelNo, sComment, sTag, sUnit, lType, lDec, dMin, dMax})

        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        DllMXFileAccess.MXGetGroupInfo(0, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        Assert.Equal({"Furnace", "Utility"}, arGroupName)
        Assert.Equal({2, 1}, arGroupChannelCount)
        ' Each list names a group's channels as comma-terminated numbers one below the channel
        ' number. Channels 1 and 2 give "0,1,", and channel 5 gives "4,".
        Assert.Equal({"0,1,", "4,"}, arGroupChannel)

        ' The alarm settings are those of the channel the last channel read left (channel 5, index 2).
        Dim lAlarmChannelNo As Integer, sAlarmType As String = "", sAlarmTypeShort As String = "", dOn, dOff As Double
        DllMXFileAccess.MXGetAlarmInfo(0, m_sFile, 1, lAlarmChannelNo, sAlarmType, sAlarmTypeShort, dOn, dOff)
        Assert.Equal(Of Object)({3, "Absolute value Low", "L", 5.0, 8.0}, {lAlarmChannelNo, sAlarmType, sAlarmTypeShort, dOn, dOff})

        Dim lMarkColor As Integer, sMarkType As String = "", iMarkGroup As Short, sMarkMessage As String = ""
        ' Marks are addressed from 0, and the two marks match the event count of 2 asserted in the
        ' header test.
        DllMXFileAccess.MXGetMarkInfo(0, m_sFile, 0, lMarkColor, sMarkType, iMarkGroup, sMarkMessage)
        Assert.Equal(Of Object)({255, "Left", 1S, "start fill"}, {lMarkColor, sMarkType, iMarkGroup, sMarkMessage})
        DllMXFileAccess.MXGetMarkInfo(0, m_sFile, 1, lMarkColor, sMarkType, iMarkGroup, sMarkMessage)
        Assert.Equal(Of Object)({"Center", 2S, "valve"}, {sMarkType, iMarkGroup, sMarkMessage})
    End Sub

    <Fact>
    Public Sub MeasDataExListsEveryValueWithItsChannelAndTime()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Nothing for both the include and the exclude filter keeps all channels, giving 3
        ' channels × 6 rows = 18 entries.
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DllMXFileAccess.MXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        Assert.Equal(18, dy_lst.Count)
        ' The asserts show entries grouped by channel, so index 2 is the third row of channel 1.
        ' Its time is 0.250 s + 2 × 1.5 s, which gives 10:00:03.250.
        Dim dy_v As cls_ListMeasurementValues = dy_lst(2)
        ' lTimeInSec is asserted as milliseconds since the epoch (…803250), while lTimeInMSec
        ' keeps only the 250.
        Assert.Equal(Of Object)({1, 0, 12.51, 1, "03/15/2024 10:00:03", "10:00:03.250", 1710496803250L, 250L, "1", "TI101", "Furnace top", "degC"},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.AlarmStatus, dy_v.sDateTime, dy_v.sTime, dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.sChannelName, dy_v.sChannelTAG, dy_v.sChannelTAGComment, dy_v.sChannelUnit})
        ' dtDateTime drops the milliseconds that sTime keeps.
        Assert.Equal(New Date(2024, 3, 15, 10, 0, 3), dy_v.dtDateTime)
        Assert.Equal({456.7, 457.0, 457.5, 458.0, 459.0, 460.0}, dy_lst.Where(Function(v) v.Channel = 2).Select(Function(v) v.ValueMin))
        Assert.Equal({12.0, 13, 15, 16, 18, 20}, dy_lst.Where(Function(v) v.Channel = 5).Select(Function(v) v.ValueMin))
        Assert.Equal({"10:00:00.250", "10:00:01.750", "10:00:03.250", "10:00:04.750", "10:00:06.250", "10:00:07.750"}, sTime.Take(6))
    End Sub

    <Fact>
    Public Sub MeasDataExFiltersChannelsAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        ' Keeping 1 and 5 and dropping 2 should select the same channels. The loop below checks
        ' that both calls agree.
        Dim dy_include As List(Of cls_ListMeasurementValues) = DllMXFileAccess.MXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1", "5"}, Nothing, False)
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DllMXFileAccess.MXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"2"}, False)
        For Each dy_lst As List(Of cls_ListMeasurementValues) In {dy_include, dy_exclude}
            ' ChannelIndex keeps the channel's position in the file: channel 5 stays at 2 even
            ' when channel 2 is filtered out.
            Assert.Equal({"1:0:12.34", "5:2:12"}, dy_lst.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & v.ValueMin))
            ' Two channels × 6 rows gives 12.
            Assert.Equal(12, dy_lst.Count)
        Next
        ' This call leaves the last argument at its default. The asserts then expect the first and
        ' last row masked, with sDate "DEMO" and value 0, while the middle four rows stay real.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DllMXFileAccess.MXGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing)
        Assert.Equal({"DEMO", "03/15/2024", "03/15/2024", "03/15/2024", "03/15/2024", "DEMO"}, dy_demo.Select(Function(v) v.sDate))
        Assert.Equal({0, 12.4, 12.51, -1.5, 12.6, 0}, dy_demo.Select(Function(v) v.ValueMin))
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArraysStepByStep()
        Dim lCRCStatus, lMeasChannelCount, lValidDataCount, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lUserFlag, lUnitNum As Integer
        Dim sSampleRate As String = "", sStartTimeInSec As String = "", sStartTimeInMSec As String = "", s As String = ""
        ' The single variable s soaks up every string output this test does not need.
        DllMXFileAccess.MXGetInfo(0, m_sFile, lCRCStatus, s, s, s, s, s, s, lMeasChannelCount, lValidDataCount, s, s, s, sSampleRate, s, s, s,
                                  lGroupNum, lChInGrpNum, s, lAlarmNum, lEventNum, lUserFlag, lUnitNum, s, s, 0, s, s, sStartTimeInSec, sStartTimeInMSec)
        Dim iValidNum As Integer = lValidDataCount
        ' Columns of the value arrays follow this list. Column 0 and the trailing "" hold no
        ' channel, so channels 1, 2 and 5 land in columns 1 to 3.
        Dim sChIndex As String() = {"", "1", "2", "5", ""}
        ' Decimals and data types are indexed by the same column numbers as sChIndex.
        Dim iDecPoint As Integer() = {0, 2, 1, 0}, lChannelDataType As Integer() = {0, 2, 4, 260}
        ' VB bounds are inclusive, so each array gets iValidNum + 1 slots.
        Dim sDate(iValidNum) As String, sTime(iValidNum) As String, sTimeEasy(iValidNum) As String, sTimeMsec(iValidNum) As String
        Dim dDatamin(iValidNum, 3) As Double, sDataAlarmStatus(iValidNum, 3) As String
        ' Slot 0 carries the start seconds, start milliseconds and sample rate into MXGetMeasData.
        ' The call then overwrites slot 0 with the first row's time, as the next assert shows.
        sTime(0) = sStartTimeInSec
        sTimeEasy(0) = sStartTimeInMSec
        sTimeMsec(0) = sSampleRate
        DllMXFileAccess.MXGetMeasData(0, m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, lChannelDataType, sDataAlarmStatus)
        Assert.Equal({"10:00:00.250", "10:00:01.750", "10:00:03.250", "10:00:04.750"}, sTime.Take(4))
        Assert.Equal({"03/15/2024", "10:00:03", "250"}, {sDate(2), sTimeEasy(2), sTimeMsec(2)})
        ' Times begin at index 0, but values begin at row 1. Row 0 of dDatamin ends up holding the
        ' channel number of each column (1 here, 5 in column 3).
        Assert.Equal({1.0, 12.34, 12.4, 12.51, -1.5}, Enumerable.Range(0, 5).Select(Function(k) dDatamin(k, 1)))
        Assert.Equal({5.0, 12.0, 13.0}, Enumerable.Range(0, 3).Select(Function(k) dDatamin(k, 3)))
        ' Alarm status follows the same row-1 start as the values.
        Assert.Equal({"OFF", "H", "H", "L"}, Enumerable.Range(1, 4).Select(Function(k) sDataAlarmStatus(k, 1)))
    End Sub

    <Fact>
    Public Sub TimeHelpersSplitRecorderSecondsAndCountMilliseconds()
        Dim sDateTime As String = "", sDate As String = "", sTime As String = "", sTimeEasy As String = "", sTimeMsec As String = ""
        ' Whole seconds and milliseconds go in separately. The 7 ms is zero-padded to "007" in
        ' every string output, and the returned Date drops it.
        Dim dy_dt As Date = DllMXFileAccess.DisplayTimeMX(1710496803, 7, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal(New Date(2024, 3, 15, 10, 0, 3), dy_dt)
        Assert.Equal({"03/15/2024 10:00:03.007", "03/15/2024", "10:00:03.007", "10:00:03", "007"}, {sDateTime, sDate, sTime, sTimeEasy, sTimeMsec})
        ' Worked example: 1 h × 3,600,000 + 2 min × 60,000 + 3 s × 1,000 + 456 = 3,723,456 ms.
        Assert.Equal(3723456, DllMXFileAccess.fkt_DateTimeToMsec("01:02:03.456"))
        ' An empty time string yields 0 rather than an error.
        Assert.Equal(0, DllMXFileAccess.fkt_DateTimeToMsec(""))
    End Sub

End Class
