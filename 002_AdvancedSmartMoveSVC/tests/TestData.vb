Imports System.IO
Imports System.Reflection
Imports System.Threading

' The tests share the service's module globals, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test set-up: a temporary data folder holding the INI, the status file, the event log, the
''' source folder "in" and the converter's output "converted", with the service's globals pointed
''' at it as fkt_ReadVersion and fkt_ReadIniSettings point them at the real one.
''' </summary>
Friend Module TestData

    Friend gl_sTestFolder As String

    ''' <summary>
    ''' A new data folder; sIniLines (lines separated by "|", {in} for the source folder) becomes its
    ''' AdvancedSmartMove.ini. The log mask lets every entry pass.
    ''' </summary>
    Friend Sub NewDataFolder(Optional ByVal sIniLines As String = "")
        gl_sTestFolder = Path.Combine(Path.GetTempPath(), "smartmove-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(InFolder())
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(gl_sTestFolder, "eventlog"))
        Environment.SetEnvironmentVariable("SMARTMOVE_CONVERTED_DIR", Path.Combine(gl_sTestFolder, "converted"))
        fkt_ReadVersion()
        gl_sPathAllUserApplication = gl_sTestFolder & "\"
        If sIniLines.Length > 0 Then WriteIni(sIniLines)
        gl_sEventlogRate = "30"
        fkt_ReadIniSettings(True)
        gl_iErrorCounter = 0
        gl_bLicenceOneProject = False
        gl_ListConvertFileStack.Clear()
    End Sub

    Friend Sub WriteIni(ByVal sIniLines As String)
        File.WriteAllText(Path.Combine(gl_sTestFolder, "AdvancedSmartMove.ini"), sIniLines.Replace("{in}", InFolder()).Replace("|", vbLf) & vbLf)
    End Sub

    Friend Function InFolder() As String
        Return Path.Combine(gl_sTestFolder, "in")
    End Function

    ''' <summary>
    ''' Creates sName under the source folder, last written iHoursAgo hours ago.
    ''' </summary>
    Friend Function NewSourceFile(ByVal sName As String, Optional ByVal iHoursAgo As Integer = 0) As String
        Dim dy_sFile As String = Path.Combine(InFolder(), sName)
        Directory.CreateDirectory(Path.GetDirectoryName(dy_sFile))
        File.WriteAllText(dy_sFile, "data of " & sName)
        File.SetLastWriteTime(dy_sFile, Now.AddHours(-iHoursAgo))
        Return dy_sFile
    End Function

    Friend Function IniValue(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String) As String
        Return clsFU.INIRead(Path.Combine(gl_sTestFolder, sFile), sSection, sKey, "")
    End Function

    Friend Function EventLogText() As String
        Dim dy_sFolder As String = Path.Combine(gl_sTestFolder, "eventlog")
        If Not Directory.Exists(dy_sFolder) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(dy_sFolder, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    Friend Function QueuedFiles() As String
        Return String.Join(",", gl_ListConvertFileStack.Select(Function(y) y.sFilename).OrderBy(Function(s) s))
    End Function

    Friend Function PrivateField(ByVal tType As Type, ByVal sName As String, Optional ByVal oInstance As Object = Nothing) As Object
        Return tType.GetField(sName, BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance).GetValue(oInstance)
    End Function

    ''' <summary>
    ''' Runs the task stack on its own thread as sub_ThreadingStart does (after clearing the stop
    ''' flag that an earlier sub_ThreadingStop may have left) until bDone holds or 30 s have passed;
    ''' returns the most converters seen at once.
    ''' </summary>
    Friend Function RunTaskStackUntil(ByVal bDone As Func(Of Boolean)) As Integer
        GetType(mod_multithreading).GetField("dy_bThreadRunTaskStackSTOP", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, False)
        Dim dy_Thread As New Thread(AddressOf Sub_ThreadRunTaskStack) With {.IsBackground = True}
        Dim dy_iMostActive As Integer = 0
        Dim dy_dEnd As Date = Now.AddSeconds(30)
        dy_Thread.Start()
        Do Until bDone() OrElse Now > dy_dEnd
            dy_iMostActive = Math.Max(dy_iMostActive, gl_iInstanceCounterActive)
            Thread.Sleep(20)
        Loop
        dy_Thread.Abort()
        dy_Thread.Join()
        Return dy_iMostActive
    End Function

    Friend Function RunProgram(ByVal sFile As String, ByVal sArguments As String) As String
        Dim dy_psi As New ProcessStartInfo(sFile, sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using dy_Process As Process = Process.Start(dy_psi)
            Dim dy_sOutput As String = dy_Process.StandardOutput.ReadToEnd()
            dy_Process.WaitForExit()
            Return dy_sOutput
        End Using
    End Function

End Module
