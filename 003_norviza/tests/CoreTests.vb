Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports norviza.cls_Extenders
Imports Xunit

' The readers share module state and native handles, and the forms one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests below compare against the running machine or use temp files and temp domains, so they
''' hold on any machine.
''' </summary>
Public Class CoreTests

    <Fact>
    Public Sub TimeZoneReportsThisMachine()
        Dim dy_tz As New cls_timezone
        Dim dy_zone As TimeZone = TimeZone.CurrentTimeZone
        Dim dy_changes As DaylightTime = dy_zone.GetDaylightChanges(Date.Now.Year)
        Assert.Equal(dy_zone.StandardName, dy_tz.GetPCCurrentTimeZoneName)
        ' The offset follows the same convention as in cls_data: the negated UTC offset in
        ' minutes.
        Assert.Equal(-CInt(dy_zone.GetUtcOffset(Date.Now).TotalMinutes), dy_tz.GetPCCurrentUTCOffset)
        Assert.Equal(dy_zone.IsDaylightSavingTime(Date.Now), dy_tz.GetPCIsDaylightSavingTimeActive)
        Assert.Equal(dy_changes.Start, dy_tz.GetPCDaylightStart_DateTime)
        ' The daylight delta is negated in the same way, so a one-hour shift reports -60.
        Assert.Equal(-CInt(dy_changes.Delta.TotalMinutes), dy_tz.GetPCDaylightDelta)
        ' The UTC time is compared with a 60-second tolerance, because the two clocks are read at
        ' different moments.
        Assert.InRange((Date.UtcNow - dy_tz.GetPCCurrentUTC_DateTime).TotalSeconds, 0, 60)
    End Sub

    <Fact>
    Public Sub TimeZoneTellsDaylightSavingInTheSouth()
        ' A domain reads the machine's zone once, so a fresh one reads the TZ set here.
        Dim dy_sTZ As String = Environment.GetEnvironmentVariable("TZ")
        ' TZ is set before the domain is created, and it is restored in Finally even when an
        ' assertion fails.
        Environment.SetEnvironmentVariable("TZ", "Australia/Sydney")
        ' The new domain reuses the current domain's setup, so it can load the assembly under
        ' test.
        Dim dy_domain As AppDomain = AppDomain.CreateDomain("south", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            dy_domain.DoCallBack(AddressOf ReadDaylightSavingIsSet)
            ' Sydney's standard name is AEST, and the zone observes daylight saving, so the flag
            ' is True.
            Assert.Equal(Of Object)({"AEST", True}, dy_domain.GetData("zone"))
        Finally
            AppDomain.Unload(dy_domain)
            Environment.SetEnvironmentVariable("TZ", dy_sTZ)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so the delegate carries no test-class instance into the other domain. The results
    ''' travel back as an Object array through SetData.
    ''' </summary>
    Private Shared Sub ReadDaylightSavingIsSet()
        Dim dy_tz As New cls_timezone
        AppDomain.CurrentDomain.SetData("zone", New Object() {dy_tz.GetPCCurrentTimeZoneName, dy_tz.GetPCDaylightSavingTimeIsSet})
    End Sub

    <Fact>
    Public Sub StringExtensionsCutConvertAndEncrypt()
        Assert.Equal("Channel Of Unit A", "channel OF unit a".ToProper)
        Dim dy_s As String = "channel [CH01] of unit A"
        Assert.Equal("chan", dy_s.Left(4))
        Assert.Equal("it A", dy_s.Right(4))
        ' LeftOf matches case-sensitively by default; passing False ignores case.
        Assert.Equal("channel ", dy_s.LeftOf("[CH"))
        Assert.Equal("channel ", dy_s.LeftOf("[ch", False))
        ' With no match, LeftOf returns the whole string unchanged.
        Assert.Equal(dy_s, dy_s.LeftOf("[ch"))
        Assert.Equal("01] of unit A", dy_s.RightOf("[CH"))
        ' The Rev variants use the last occurrence: " " before "A" splits off "A".
        Assert.Equal("channel [CH01] of unit", dy_s.LeftOfRev(" "))
        Assert.Equal("A", dy_s.RightOfRev(" "))
        Assert.Equal("CH01", dy_s.InBetween("[", "]"))
        Assert.Equal(-42, "-42".ToInteger)
        ' Text that is not a whole integer converts to 0; "4.2" also fails IsInteger.
        Assert.Equal(0, "4x".ToInteger)
        Assert.True("-42".IsInteger)
        Assert.False("4.2".IsInteger)
        ' The round trip includes non-ASCII characters, so the text encoding must survive
        ' encryption.
        Dim dy_sCipher As String = "Grüße 12.34".EncryptTripleDES("key")
        Dim dy_bOk As Boolean
        Assert.NotEqual("Grüße 12.34", dy_sCipher)
        Assert.Equal("Grüße 12.34", dy_sCipher.DecryptTripleDES("key", dy_bOk))
        Assert.True(dy_bOk)
        ' A wrong key must not give the original text back; the flag is not checked for this case.
        Assert.NotEqual("Grüße 12.34", dy_sCipher.DecryptTripleDES("other", dy_bOk))
    End Sub

    <Fact>
    Public Sub FileUtilitiesReadAndWriteFilesIniAndObjectsCompareHashesAndDrawNumbers()
        Dim dy_fu As New cls_FileUtilities
        Dim dy_sDir As String = Path.Combine(Path.GetTempPath(), "norviza-" & System.Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dy_sDir)
        Dim dy_sIni As String = Path.Combine(dy_sDir, "rec.ini")
        ' The INI value is written and read back. A key that is missing returns the given default.
        dy_fu.INIWrite(dy_sIni, "Recorder", "Type", "MX100")
        Assert.Equal("MX100", dy_fu.INIRead(dy_sIni, "Recorder", "Type", "none"))
        Assert.Equal("none", dy_fu.INIRead(dy_sIni, "Recorder", "Serial", "none"))

        Dim dy_sFile As String = Path.Combine(dy_sDir, "run.MXD")
        dy_fu.FileSave(dy_sFile, "data")
        ' The extension comes back without its dot, and a file with no extension gives an empty
        ' string.
        Assert.Equal("MXD", dy_fu.GetFileExtension(dy_sFile))
        Assert.Equal("", dy_fu.GetFileExtension(Path.Combine(dy_sDir, "noext")))
        ' With True, FileOnly strips the directory and the extension.
        Assert.Equal("run", dy_fu.FileOnly(dy_sFile, True))
        Assert.Equal("C:\data\", dy_fu.AddBackSlash("C:\data"))
        Assert.True(dy_fu.FileNotInUse(dy_sFile))
        Using dy_fs As New FileStream(dy_sFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' Another open stream makes FileNotInUse False even though it shares Read. After Using
            ' ends, the file counts as free again.
            Assert.False(dy_fu.FileNotInUse(dy_sFile))
        End Using
        Assert.True(dy_fu.FileNotInUse(dy_sFile))
        File.WriteAllText(dy_sFile, "CH01" & vbCrLf & "CH02" & vbCrLf)
        ' ReadLine counts lines from 1.
        Assert.Equal({"CH01", "CH02"}, {dy_fu.ReadLine(dy_sFile, 1), dy_fu.ReadLine(dy_sFile, 2)})
        ' A save that fails throws and leaves the file saved before.
        Dim dy_sObj As String = Path.Combine(dy_sDir, "run.bin")
        dy_fu.SaveSerializedObject(dy_sObj, New List(Of String) From {"CH01"})
        ' The second save throws because its list holds dy_fu. The file from the first save must
        ' still load with its old content.
        Assert.ThrowsAny(Of Exception)(Sub() dy_fu.SaveSerializedObject(dy_sObj, New List(Of Object) From {"CH02", dy_fu}))
        Assert.Equal({"CH01"}, dy_fu.LoadSerializedObject(dy_sObj))
        Directory.Delete(dy_sDir, True)

        ' Hashes that differ in one byte compare False.
        Assert.False(dy_fu.CompareHashes({&H12, &H80}, {&H12, &HFF}))
        Dim dy_draws As New List(Of Integer)
        For i As Integer = 1 To 600
            ' 600 draws of RandomNumber(6, 1) must produce each of 1 to 6, so both bounds are
            ' included.
            dy_draws.Add(CInt(dy_fu.RandomNumber(6, 1)))
        Next
        Assert.Equal({1, 2, 3, 4, 5, 6}, dy_draws.Distinct().OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub StrFilterKeepsOrRemovesTheGivenCharacters()
        ' In keep mode the null, '-' and '?' are dropped, since only the listed letters and digits
        ' survive.
        Assert.Equal("CH12", DllDXFileAccess.fkt_StrFilter("CH-12" & vbNullChar & "?", "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", True))
        ' Without the flag, the listed characters are removed instead.
        Assert.Equal("CH12", DllDXFileAccess.fkt_StrFilter("CH-12", "-"))
        ' With only the text given, the null character is removed and the trailing spaces stay.
        Assert.Equal("Unit A  ", DllDXFileAccess.fkt_StrFilter("Unit A" & vbNullChar & "  "))
    End Sub

    <Fact>
    Public Sub SetCommaAndFormatPadsTheIntegerPart()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        ' The last 2 digits become the decimals after a comma, and the integer part is padded to 5
        ' digits: 12345 becomes "00123,45".
        Assert.Equal("00123,45", mod_function.SetCommaAndFormat(12345, 2, 5))
        Assert.Equal("012345", mod_function.SetCommaAndFormat(12345, 0, 6))
        ' The minus sign stays outside the padding, so -50 becomes "-00000,50".
        Assert.Equal("-00000,50", mod_function.SetCommaAndFormat(-50, 2, 5))
    End Sub

    <Fact>
    Public Sub MsecToTimeSplitsTheDayAndRollsOverToTheNextDay()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim dy_sStart As String = "03/15/2024"
        Dim dy_sDate As String = "", dy_sTime As String = "", dy_sEasy As String = "", dy_sMsec As String = "", dy_sDateTime As String = ""
        Dim dy_iMs As Integer = 3723456
        ' 3723456 ms = 1 h + 2 min + 3 s + 456 ms, so the time of day is 01:02:03.456.
        DllDXFileAccess.fkt_MsecToTime(dy_iMs, dy_sStart, dy_sDate, dy_sTime, dy_sEasy, dy_sMsec, dy_sDateTime)
        Assert.Equal({"03/15/2024", "01:02:03.456", "01:02:03", "456", "03/15/2024 01:02:03"}, {dy_sDate, dy_sTime, dy_sEasy, dy_sMsec, dy_sDateTime})
        ' Exactly one day of milliseconds, 86400000.
        dy_iMs = 24 * 3600 * 1000
        DllDXFileAccess.fkt_MsecToTime(dy_iMs, dy_sStart, dy_sDate, dy_sTime, dy_sEasy, dy_sMsec)
        ' A full day rolls the date over to 03/16/2024. The start date passed ByRef is moved on to
        ' that day as well.
        Assert.Equal({"03/16/2024", "00:00:00.000", "03/16/2024"}, {dy_sDate, dy_sTime, dy_sStart})
        ' The millisecond count passed ByRef is reduced by the day it rolled over, leaving 0.
        Assert.Equal(0, dy_iMs)
    End Sub

End Class
