Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The DXP reader on the made-up recording stubs/recordings/press.DBD (through the DXP stand-in):
''' channels 1 (short, 1 decimal), 2 (long, 2 decimals), 3 (short, log kind 4) and the math channel
''' 31 (short, log kind 3 over 0..4000 and decades 0..4), six rows of min:max pairs 2 s apart from
''' 2024-03-12 14:05:10.250 (recorder second 1710252310).
''' </summary>
Public Class DXPTests

    ''' <summary>
    ''' The path is resolved against the test assembly's directory, so the recordings must be copied
    ''' next to the built tests.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "press.DBD")

    Public Sub New()
        ' Each test instance sets the invariant culture, which the month/day/year strings below
        ' rely on.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FileInfoListsTheHeaderAndGetInfoReturnsItsFields()
        Dim dy_lst As New ListBox
        Dim dy_ar As String(,) = CType(DllDXPFileAccess.fkt_ReadDXPFileInfo(m_sFile, dy_lst), String(,))
        ' Unlike the DXADV test, the whole list is compared in order here, so adding, removing or
        ' reordering a line fails the test.
        Assert.Equal({"File Type: " & vbTab & "Display data", "Device Type: " & vbTab & "DXP220", "Serial No: " & vbTab & "S7P112233", "File Message: " & vbTab & "Press line 2",
                      "Meas. Ch. Count: " & vbTab & "3", "Math Ch. Count: " & vbTab & "1", "Sampling Int.: " & vbTab & "2000", "Data Count: " & vbTab & "6",
                      "Start Time: " & vbTab & "03/12/2024 14:05:10.250", "End Time: " & vbTab & "03/12/2024 14:05:20.250", "Trigger: " & vbTab & "03/12/2024 14:05:14.250",
                      "Time Correct.: " & vbTab & "1", "Started by: " & vbTab & "Key entry Miller", "Stopped by: " & vbTab & "Communication entry Admin",
                      "Group Name: " & vbTab & "Press - Flow", "Alarm Num.: " & vbTab & "3", "Event Num.: " & vbTab & "3", "User Num.: " & vbTab & "2", "Oper. Log Num.: " & vbTab & "3"},
                     dy_lst.Items.Cast(Of String))
        ' Row 11 holds the end time without milliseconds; 6 rows 2 s apart from 10.250 end at
        ' 10.250 + 5 × 2 s = 14:05:20.250.
        Assert.Equal({"sEndTimeEasy", "14:05:20"}, {dy_ar(11, 0), dy_ar(11, 1)})

        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = ""
        Dim sSampleRate As String = "", sTimeCorrect As String = "", sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = ""
        Dim sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = "", sStartingCond As String = "", sDividingCond As String = ""
        Dim sGroupName As String = "", sStartTimeEasy As String = "", sEndTimeEasy As String = ""
        Dim lCRCStatus, lMeas, lMath, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOpeLogNum As Integer
        ' The DXP signature differs from the DXADV one: it has no extension count and no split
        ' start date, and it returns the user flag and operation-log count instead of block and
        ' signature counts.
        DllDXPFileAccess.DXPGetInfo(0, m_sFile, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeas, lMath, lValid, sStartTime, sEndTime, sSampleRate, sTimeCorrect,
                                    sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond,
                                    lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOpeLogNum, sStartTimeEasy, sEndTimeEasy)
        ' sTriggerTime keeps the milliseconds, 4 s after the start.
        Assert.Equal({"14:05:10", "03/12/2024", "14:05:14.250", "Miller", "Admin", "1", "2"}, {sStartTimeEasy, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartingCond, sDividingCond})
        Assert.Equal({0, 3, 1, 6, 2, 2, 2, 2, 3, 3, 1, 1, 4, 3}, {lCRCStatus, lMeas, lMath, lValid, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOpeLogNum})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheReportTags()
        ' As in the DXADV test, ti_3 is pre-filled so the assert proves the reader clears it for a
        ' recording with two groups.
        mod_globalvariable.ti_3 = "left over"
        Dim dy_ar As String(,) = CType(DllDXPFileAccess.DXPGetFileElements(0, m_sFile), String(,))
        Assert.Equal({"Press line 2", "DXP220", "S7P112233", "3", "Press", "Flow", ""}, {ti_F, ti_R, ti_S, ti_C, ti_1, ti_2, ti_3})
        Assert.Equal({"12", "03", "24", "2024", "14", "05", "10"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' Lot 17 is zero-padded to two, three and four digits; ti_C3 is "" because only two
        ' comments exist.
        Assert.Equal({"Lot P", "17", "17", "017", "0017", "Start of lot", "End of lot", ""}, {ti_B, ti_L, ti_LL, ti_LLL, ti_LLLL, ti_C1, ti_C2, ti_C3})
        Assert.Equal({"ti_R", "DXP220"}, {dy_ar(55, 0), dy_ar(55, 1)})
    End Sub

    <Fact>
    Public Sub BatchInfoGivesNameLotCommentsAndTexts()
        ' sC3 starts as "x" so the assert proves the reader clears it for a recording with only
        ' two comments.
        Dim lFlag, lNo, lComments As Integer, sName As String = "", sApp As String = "", sSupervisor As String = "", sManager As String = "", sC1 As String = "", sC2 As String = "", sC3 As String = "x"
        ' sU3 and sTime3 start as "x" for the same reason: the reader must blank them, not leave
        ' them as they were.
        Dim sU1 As String = "", sTime1 As String = "", sU2 As String = "", sTime2 As String = "", sU3 As String = "x", sTime3 As String = "x"
        Dim dy_lst As List(Of cls_ListBatchData) = DllDXPFileAccess.DXPGetBatchInfo(0, m_sFile, lFlag, sName, lNo, sApp, sSupervisor, sManager, sC1, sC2, sC3, sU1, sTime1, sU2, sTime2, sU3, sTime3, lComments)
        Assert.Equal(Of Object)({1, "Lot P", 17, "Pressing", "Baker", "Clark", "Start of lot", "End of lot", "", 2}, {lFlag, sName, lNo, sApp, sSupervisor, sManager, sC1, sC2, sC3, lComments})
        Assert.Equal({"Miller", "03/12/2024 14:05:10", "Admin", "03/12/2024 14:05:20", "", ""}, {sU1, sTime1, sU2, sTime2, sU3, sTime3})
        ' Two comment entries come first, then three text entries with comment number 0.
        Assert.Equal({1, 2, 0, 0, 0}, dy_lst.Select(Function(b) b.lBatchCommentNo))
        Assert.Equal(Of Object)({"03/12/2024", "14:05:20", 1710252320L, 3}, {dy_lst(1).sBatchCommentDate, dy_lst(1).sBatchCommentTime, dy_lst(1).lBatchCommentTimeInSec, dy_lst(1).lBatchLotNoDigit})
        ' Entry 4 is the third text entry, whose title and text hold the manager slot.
        Assert.Equal({"3", "Manager", "Clark"}, {dy_lst(4).lBatchTextNo.ToString, dy_lst(4).sBatchTextTitel, dy_lst(4).sbatchText})
    End Sub

    <Fact>
    Public Sub ChannelInfoOfOneChannel()
        Dim iChannelNo As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lyAxis, llinScl, llogMin, llogMax As Integer, dMin, dMax As Double
        ' Index 3 is zero-based and selects the fourth channel, the math channel 31, which has
        ' type 1.
        DllDXPFileAccess.DXPGetChDataInfo(0, m_sFile, 3, iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax)
        Assert.Equal(Of Object)({31S, "CH31", "FL31", "m3/h", 1, 0, 65535, 0.0, 4000.0, 1, 3, 0, 4},
                                {iChannelNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lyAxis, llinScl, llogMin, llogMax})
    End Sub

    <Fact>
    Public Sub MeasDataExListsEveryValueScaledWithItsChannelAndTime()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        Dim dy_lst As List(Of cls_ListMeasurementValues) = DllDXPFileAccess.DXPGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, Nothing, Nothing, False)
        ' 24 entries = 6 rows × 4 channels, ordered channel by channel.
        Assert.Equal(24, dy_lst.Count)
        Dim dy_v As cls_ListMeasurementValues = dy_lst(2)
        ' Entry 2 is channel 1's row 2, at 10.250 + 2 × 2 s = 14:05:14.250, and lTimeInSec is
        ' 1710252310 + 4.
        Assert.Equal(Of Object)({1, 0, 30.3, 31.0, 1, 1, "03/12/2024", "03/12/2024 14:05:14", "14:05:14.250", "14:05:14", "250", 1710252314L, 250L, 2, "CH01", "TI101", "degC"},
                                {dy_v.Channel, dy_v.ChannelIndex, dy_v.ValueMin, dy_v.ValueMax, dy_v.AlarmStatus, dy_v.DecPoint, dy_v.sDate, dy_v.sDateTime, dy_v.sTime, dy_v.sTimeEasy,
                                 dy_v.sTimeMsec, dy_v.lTimeInSec, dy_v.lTimeInMSec, dy_v.MeasurementIndex, dy_v.sChannelName, dy_v.sChannelTAG, dy_v.sChannelUnit})
        Assert.Equal(New Date(2024, 3, 12, 14, 5, 14), dy_v.dtDateTime)
        Dim fValues = Function(iChannel As Integer, bMax As Boolean) dy_lst.Where(Function(v) v.Channel = iChannel).Select(Function(v) Math.Round(If(bMax, v.ValueMax, v.ValueMin), 6))
        ' raw / 10 ^ decimals
        Assert.Equal({30.0, 30.1, 30.3, 29.8, 29.7, 29.6}, fValues(1, False))
        ' Channel 2 is a long with 2 decimals: a raw 1250 gives 12.5.
        Assert.Equal({12.5, 12.6, 12.7, 12.8, 12.9, 13.0}, fValues(2, True))
        ' kind 4: 10 ^ (raw / 1000)
        Assert.Equal({10.0, 100, 0.1, 1, 10, 100}, fValues(3, False))
        ' kind 3: raw / 4000 of the decades 0..4
        Assert.Equal({100.0, 100, 1000, 1000, 10, 100}, fValues(31, True))
        ' Only channel 2's row 2 carries alarm status 2; its other rows are 0.
        Assert.Equal({0, 0, 2, 0, 0, 0}, dy_lst.Where(Function(v) v.Channel = 2).Select(Function(v) v.AlarmStatus))
        Assert.Equal({"14:05:10.250", "14:05:12.250", "14:05:14.250", "14:05:16.250", "14:05:18.250", "14:05:20.250"}, sTime.Take(6))
        ' kind 3 with a decimal and a negative minimum (dryer.DAD): raw / 10 of -100.0..100.0 over the decades -3..1
        Dim sDryer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "dryer.DAD")
        ' The DXP reader decodes the DXADV dryer recording with the same log scaling: raw / 10 of
        ' -100, 0, 50 and 100 gives 0.001, 0.1, 1 and 10.
        Assert.Equal({0.001, 0.1, 1, 10}, DllDXPFileAccess.DXPGetMeasDataEx(0, sDryer, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, Nothing, False).Select(Function(v) Math.Round(v.ValueMin, 6)))
    End Sub

    <Fact>
    Public Sub MeasDataExFiltersChannelsAndMasksDemoRows()
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sTimeEasy As String() = Nothing, sTimeMsec As String() = Nothing
        Dim dy_include As List(Of cls_ListMeasurementValues) = DllDXPFileAccess.DXPGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2", "31"}, Nothing, False)
        ' This call names only channel 2 in the include list, yet with 1 and 3 excluded it returns
        ' 2 and 31, so the exclude list decides which channels are read.
        Dim dy_exclude As List(Of cls_ListMeasurementValues) = DllDXPFileAccess.DXPGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"2"}, {"1", "3"}, False)
        For Each dy_lst As List(Of cls_ListMeasurementValues) In {dy_include, dy_exclude}
            Assert.Equal({"2:1:12.34", "31:3:10"}, dy_lst.Where(Function(v) v.MeasurementIndex = 0).Select(Function(v) v.Channel & ":" & v.ChannelIndex & ":" & v.ValueMin))
            ' 12 entries = 6 rows × 2 channels.
            Assert.Equal(12, dy_lst.Count)
        Next
        ' Leaving out the last argument turns masking on, which blanks the first and last rows.
        Dim dy_demo As List(Of cls_ListMeasurementValues) = DllDXPFileAccess.DXPGetMeasDataEx(0, m_sFile, sDate, sTime, sTimeEasy, sTimeMsec, {"1"}, Nothing)
        Assert.Equal({"DEMO", "03/12/2024", "03/12/2024", "03/12/2024", "03/12/2024", "DEMO"}, dy_demo.Select(Function(v) v.sDate))
        Assert.Equal({0, 30.1, 30.3, 29.8, 29.7, 0}, dy_demo.Select(Function(v) v.ValueMin))
        ' Masked rows also get alarm status 0; channel 1's alarm shows only in rows 1 and 2.
        Assert.Equal({0, 1, 1, 0, 0, 0}, dy_demo.Select(Function(v) v.AlarmStatus))
        ' The masking reaches the time array too: its first element becomes "DEMO", while row 1
        ' keeps 14:05:12.250.
        Assert.Equal({"DEMO", "14:05:12.250"}, sTime.Take(2))
    End Sub

    <Fact>
    Public Sub MeasDataFillsTheArraysShiftedByTheCallersDecimals()
        Dim iValidNum As Integer = 6
        Dim sChIndex As String() = {"", "1", "2", "3", "31", ""}
        Dim iDecPoint As Integer() = {0, 1, 2, 0, 0}
        ' These arrays have iValidNum + 1 elements and no seeds, because this reader takes every
        ' time from the recording.
        Dim sDate(iValidNum) As String, sTime(iValidNum) As String, sTimeEasy(iValidNum) As String, sTimeMsec(iValidNum) As String
        Dim dDatamin(iValidNum, 4) As Double, dDatamax(iValidNum, 4) As Double
        ' This reader takes no data types, scale flags or alarm array, so the kind 3 channel 31
        ' comes back raw.
        DllDXPFileAccess.DXPGetMeasData(0, m_sFile, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax)
        Assert.Equal({"14:05:10.250", "14:05:12.250", "14:05:14.250", "14:05:16.250", "14:05:18.250", "14:05:20.250"}, sTime.Take(6))
        Assert.Equal({"03/12/2024", "14:05:14", "250"}, {sDate(2), sTimeEasy(2), sTimeMsec(2)})
        Dim fColumn = Function(dData As Double(,), iPos As Integer) Enumerable.Range(0, iValidNum + 1).Select(Function(k) Math.Round(dData(k, iPos), 6))
        Assert.Equal({1.0, 30.0, 30.1, 30.3, 29.8, 29.7, 29.6}, fColumn(dDatamin, 1))
        ' Row 0 is the channel number 2, followed by its maxima scaled by 2 decimals.
        Assert.Equal({2.0, 12.5, 12.6, 12.7, 12.8, 12.9, 13.0}, fColumn(dDatamax, 2))
        ' Raw 2000, 3000 and so on for channel 31; these turn into 100 and 1000 once scaled as
        ' kind 3.
        Assert.Equal({31.0, 2000, 2000, 3000, 3000, 1000, 2000}, fColumn(dDatamax, 4))
    End Sub

    <Fact>
    Public Sub AlarmsGiveTheirComingGoingAndAcknowledgement()
        Dim lChannelNo, lStartNo, lEndNo, lLevel, lAckNo, lAckUserFlag As Integer
        Dim sStartDate As String = "", sStartTime As String = "", sEndDate As String = "", sEndTime As String = "", sType As String = "", sTypeShort As String = ""
        Dim sAckDate As String = "", sAckTime As String = "", sAckUser As String = ""
        DllDXPFileAccess.DXPGetAlarmInfo(0, m_sFile, 0, lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, sTypeShort, lLevel, lAckNo, sAckDate, sAckTime, lAckUserFlag, sAckUser)
        ' The alarm starts at row 1, ends at row 3 and is acknowledged at row 2, so the three
        ' times are 12.250, 16.250 and 14.250.
        Assert.Equal(Of Object)({1, 1, "03/12/2024", "14:05:12.250", 3, "03/12/2024", "14:05:16.250", "Absolute value High", "H", 1, 2, "03/12/2024", "14:05:14.250", 1, "Miller"},
                                {lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, sTypeShort, lLevel, lAckNo, sAckDate, sAckTime, lAckUserFlag, sAckUser})
        DllDXPFileAccess.DXPGetAlarmInfo(0, m_sFile, 1, lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, sTypeShort, lLevel, lAckNo, sAckDate, sAckTime, lAckUserFlag, sAckUser)
        ' An alarm that has not ended gives an end number of -1 with empty date and time; user
        ' flag 0 leaves the acknowledging user empty.
        Assert.Equal(Of Object)({2, -1, "", "", "L", 2, 4, "14:05:18.250", 0, ""}, {lChannelNo, lEndNo, sEndDate, sEndTime, sTypeShort, lLevel, lAckNo, sAckTime, lAckUserFlag, sAckUser})
        DllDXPFileAccess.DXPGetAlarmInfo(0, m_sFile, 2, lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, sTypeShort, lLevel, lAckNo, sAckDate, sAckTime, lAckUserFlag, sAckUser)
        ' An alarm without acknowledgement gives an acknowledgement number of -1 with empty date
        ' and time.
        Assert.Equal(Of Object)({31, 4, "14:05:20.250", "Delay High", 3, -1, "", ""}, {lChannelNo, lStartNo, sEndTime, sType, lLevel, lAckNo, sAckDate, sAckTime})
        DllDXPFileAccess.DXPGetAlarmInfo(0, m_sFile, 3, lChannelNo, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, sTypeShort, lLevel, lAckNo, sAckDate, sAckTime, lAckUserFlag, sAckUser)
        ' Index 3 is a second alarm on channel 31 of the same type.
        Assert.Equal(Of Object)({31, "Delay High"}, {lChannelNo, sType})
    End Sub

    <Fact>
    Public Sub EventsSingleAndListWithTheirEntryTable()
        Dim dy_lst As List(Of cls_ListEvents) = DllDXPFileAccess.DXPGetEventInfoEx(0, m_sFile)
        Dim dy_e As cls_ListEvents = dy_lst(0)
        ' Scan number 1 maps to 10.250 + 2 s = 14:05:12.250, and lTimeInMSec is 1710252312 × 1000
        ' + 250.
        Assert.Equal(Of Object)({0, 1, 1, "Valve open", "Miller", 1, "03/12/2024", "14:05:12", "14:05:12.250", 1710252312L, 1710252312250L, "ALL"},
                                {dy_e.EventNo, dy_e.lEventScanNo, dy_e.lEventMessageNo, dy_e.sEventStr, dy_e.sEventUser, dy_e.lEventUserInfo, dy_e.sEventDate, dy_e.sEventTime,
                                 dy_e.sEventTimeWithMsec, dy_e.lTimeInSec, dy_e.lTimeInMSec, dy_e.sEventGroupName})
        ' The DXP entry table has no "Event entry" line, and an unmatched code gives "unknown".
        Assert.Equal({"Key entry", "Communication entry", "unknown"}, dy_lst.Select(Function(e) e.sEventActDataType))

        ' sUser starts as "x" so the assert proves the reader clears it; this event has user info
        ' 3 and no user name.
        Dim lScanNo, lMessageNo, lUserInfo As Integer, sDate As String = "", sTime As String = "", sDataType As String = "", sStr As String = "", sUser As String = "x"
        DllDXPFileAccess.DXPGetEventInfo(0, m_sFile, 1, lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser)
        Assert.Equal(Of Object)({3, "03/12/2024", "14:05:16", "Communication entry", 3, 3, "Pump on", ""}, {lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser})
    End Sub

    <Fact>
    Public Sub OperatingLogFillsTheParallelArrays()
        Dim lNum As Integer, lLogNo As Integer() = Nothing, lSerial As Integer() = Nothing, lConfig As Integer() = Nothing, lDataNo As Integer() = Nothing
        Dim sDate As String() = Nothing, sTime As String() = Nothing, sInput As String() = Nothing, sAction As String() = Nothing, sShort As String() = Nothing, sUser As String() = Nothing
        ' The arrays are parallel: element i of each describes log record i, and lNum gives their
        ' count.
        DllDXPFileAccess.DXPGetOperatingLogInf(0, m_sFile, lNum, sDate, sTime, lLogNo, lSerial, lConfig, lDataNo, sInput, sAction, sShort, sUser)
        Assert.Equal(3, lNum)
        Assert.Equal({"03/12/2024", "03/12/2024", "03/12/2024"}, sDate)
        Assert.Equal({"14:05:10", "14:05:10", "14:05:20"}, sTime)
        ' The four arrays are joined for a single compare: log numbers 1..3, serials 101..103,
        ' config numbers 7, 7, 8 and data numbers 0, 0, 5.
        Assert.Equal({1, 2, 3, 101, 102, 103, 7, 7, 8, 0, 0, 5}, lLogNo.Concat(lSerial).Concat(lConfig).Concat(lDataNo))
        Assert.Equal({"Key entry", "Key entry", "Communication entry"}, sInput)
        Assert.Equal({"Login", "Memory start", "Setting change"}, sAction)
        Assert.Equal({"LOGIN", "START", "SET"}, sShort)
        Assert.Equal({"Miller", "Miller", "Admin"}, sUser)
    End Sub

    <Fact>
    Public Sub SignDataGivesTheLastSignature()
        Dim lLevel As Integer, sUser As String = "", sStatus As String = "", sComment As String = "", sDate As String = "", sTime As String = "", sHard As String = ""
        ' The call returns one signature, the last in the recording, at level 2.
        DllDXPFileAccess.DXPGetSignData(0, m_sFile, lLevel, sUser, sStatus, sComment, sDate, sTime, sHard)
        Assert.Equal(Of Object)({2, "Admin", "Fail", "Rejected", "03/12/2024", "14:05:20", "Communication entry"}, {lLevel, sUser, sStatus, sComment, sDate, sTime, sHard})
    End Sub

    <Fact>
    Public Sub GroupsListTheirChannelNumbersThroughTheCallersHandle()
        Dim lFileType, lHandle As Integer
        ' Opening returns 0 on success and also yields the file-type code and the handle.
        Assert.Equal(0, DllDXPFileAccess.DllDXPopenReadFile(m_sFile, lFileType, lHandle))
        Assert.Equal(&H12, lFileType)
        Dim arGroupName As String() = Nothing, arGroupChannelCount As Integer() = Nothing, arGroupChannel As String() = Nothing
        ' The handle is passed in, so the reader uses the file the caller has already opened; the
        ' path is still given.
        DllDXPFileAccess.DXPGetGroupInfo(lHandle, m_sFile, arGroupName, arGroupChannelCount, arGroupChannel)
        ' The caller that opened the handle also closes it, right after the read and before the
        ' asserts.
        DllDXPFileAccess.DllDXPcloseReadFile(lHandle)
        Assert.Equal({"Press", "Flow"}, arGroupName)
        Assert.Equal({2, 2}, arGroupChannelCount)
        Assert.Equal({"1,2,", "3,31,"}, arGroupChannel)
    End Sub

    <Fact>
    Public Sub UsersGiveNameIdAndPassword()
        Dim sUserName As String() = Nothing, sUserID As String() = Nothing, sUserPW As String() = Nothing
        ' The reader returns True once it has filled the three arrays.
        Assert.True(DllDXPFileAccess.DXPGetUserInfo(m_sFile, sUserName, sUserID, sUserPW))
        Assert.Equal({"Miller", "Admin"}, sUserName)
        Assert.Equal({"U01", "U02"}, sUserID)
        Assert.Equal({"pw1", "s3cret"}, sUserPW)
    End Sub

    <Fact>
    Public Sub TimeDisplaySplitsRecorderSeconds()
        Dim sDateTime As String = "", sDate As String = "", sTime As String = "", sTimeEasy As String = "", sTimeMsec As String = ""
        ' 7 ms are added to the recorder second; the returned Date keeps whole seconds, while the
        ' strings show ".007".
        Dim dy_dt As Date = DllDXPFileAccess.DisplayTimeDXP(1710252314, 7, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal(New Date(2024, 3, 12, 14, 5, 14), dy_dt)
        Assert.Equal({"03/12/2024 14:05:14.007", "03/12/2024", "14:05:14.007", "14:05:14", "007"}, {sDateTime, sDate, sTime, sTimeEasy, sTimeMsec})
    End Sub

End Class
