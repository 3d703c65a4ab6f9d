Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The DL850 reader on the made-up recording stubs/recordings/vibration.WDF (through the
''' DL850APIPublic stand-in): traces Relays (UINT16, logic bit names), Accel (SINT16, m/s2, 3
''' decimals) and Gate (LOGIC16), in a block of four rows 0.1 s apart from 2024-05-06 14:30:00 and
''' one of three from 14:35:10.
''' </summary>
Public Class DL850Tests

    ''' <summary>
    ''' The path is resolved against the test assembly's base directory, so the working directory
    ''' does not matter.
    ''' </summary>
    Private ReadOnly m_sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "recordings", "vibration.WDF")

    Public Sub New()
        ' Fixed texts such as "0.1" and "0.001" assume a dot as decimal separator, so the test
        ' thread gets the invariant culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub FileInfoListsEveryTraceAndBlockAndReturnsTheSummary()
        Dim dy_lst As New ListBox
        ' The reader returns an Object, which is cast to String(,) of (row, key/value).
        Dim dy_ar As String(,) = CType(mod_dl850.fkt_ReadDL850FileInfo(m_sFile, dy_lst), String(,))
        Dim dy_items As String() = dy_lst.Items.Cast(Of String).ToArray
        ' The summary lines are compared at indexes 0, 1, 3, 4 and 5; index 2 is not checked.
        Assert.Equal({"File Type: " & vbTab & "WDF", "Device Type: " & vbTab & "DL850", "Trace Count: " & vbTab & "3",
                      "Trace: " & vbTab & "Relays, Accel, Gate, ", "Block Count: " & vbTab & "2"},
                     {dy_items(0), dy_items(1), dy_items(3), dy_items(4), dy_items(5)})
        ' One group of lines per trace: the logic-bit types (UINT16, SINT16) and the plain LOGIC16.
        Assert.Equal({"Relays", "Accel", "Gate"}, dy_items.Where(Function(s) s.StartsWith("  Trace Name")).Select(Function(s) s.Split(vbTab)(1)))
        ' Each trace's group has lines indented by two spaces, with the value after a tab. Picking
        ' them by prefix keeps the check independent of group length.
        Assert.Equal({"DataTypeUINT16", "DataTypeSINT16", "DataTypeLOGIC16"}, dy_items.Where(Function(s) s.StartsWith("  Data Type")).Select(Function(s) s.Split(vbTab)(1)))
        Assert.Equal({"", "m/s2", ""}, dy_items.Where(Function(s) s.StartsWith("  Unit Vert.")).Select(Function(s) s.Split(vbTab)(1)))
        ' The horizontal unit and resolutions at fixed indexes come from the Accel group, with 0.1
        ' s between rows and 3 decimals.
        Assert.Equal({"  Unit Horiz.: " & vbTab & "s", "  Resolution H.: " & vbTab & "0.1", "  Resolution V.: " & vbTab & "0.001", "  Illegal Data: " & vbTab & "-32768"},
                     {dy_items(17), dy_items(19), dy_items(20), dy_items(21)})
        ' Then one group per block, each with its own size, date and time.
        Assert.Equal({"  Info Block 0  #####################", "  Data Count: " & vbTab & "4", "  Start Date: " & vbTab & "2024/05/06", "  Start Time: " & vbTab & "14:30:00",
                      "  Info Block 1  #####################", "  Data Count: " & vbTab & "3", "  Start Date: " & vbTab & "2024/05/06", "  Start Time: " & vbTab & "14:35:10"},
                     dy_items.Skip(30))

        Assert.Equal({"sFileType", "sDeviceType", "sFileMessage", "lMeasChannelCount", "lMathChannelCount", "lExtChannelCount", "lValidDataCount", "sStartDate", "sStartTime", "sStartTimeEasy", "sEndTimeEasy"},
                     Enumerable.Range(0, 11).Select(Function(i) dy_ar(i, 0)))
        ' lValidDataCount is 4, the row count of the first block, and the start date and time are
        ' those of block 0. The two "Easy" times are left empty.
        Assert.Equal({"WDF", "DL850", "", "3", "0", "0", "4", "2024/05/06", "14:30:00", "", ""}, Enumerable.Range(0, 11).Select(Function(i) dy_ar(i, 1)))
        ' As a side effect the reader sets module globals: the measurement count to 4 and the
        ' channel count to 3.
        Assert.Equal({4, 3}, {gl_iMeasurementcount, gl_lMeasChannelCount})
    End Sub

    <Fact>
    Public Sub FileElementsFillTheDateAndTimeTagsFromTheFirstTrace()
        ' The date and time tags are filled from the first trace's start, 2024-05-06 14:30:00.
        Dim dy_ar As String(,) = CType(mod_dl850.DL850GetFileElements(0, m_sFile), String(,))
        Assert.Equal({"06", "05", "24", "2024", "14", "30", "00"}, {ti_DD, ti_MM, ti_YY, ti_YYYY, ti_HH, ti__mm, ti_SS})
        ' Tags with no source in a WDF file are filled with zeros of their own width.
        Assert.Equal({"0", "0", "00", "0000"}, {ti_F, ti_C, ti_LL, ti_LLLL})
        ' The returned table has 55 rows, with ti_YYYY at row 14.
        Assert.Equal(55, dy_ar.GetLength(0))
        Assert.Equal({"ti_YYYY", "2024"}, {dy_ar(14, 0), dy_ar(14, 1)})
    End Sub

    <Fact>
    Public Sub AFileThatCannotBeReadGivesNothingAndEmptyTags()
        Dim dy_sMissing As String = Path.Combine(Path.GetTempPath(), "norviza-missing.WDF")
        ' An unreadable file makes the info reader return Nothing.
        Assert.Null(mod_dl850.fkt_ReadDL850FileInfo(dy_sMissing, New ListBox))
        Dim dy_ar As String(,) = CType(mod_dl850.DL850GetFileElements(0, dy_sMissing), String(,))
        ' For an unreadable file the tag table comes back with every cell empty.
        Assert.Equal({"", "", "", ""}, dy_ar.Cast(Of String))
    End Sub

End Class
