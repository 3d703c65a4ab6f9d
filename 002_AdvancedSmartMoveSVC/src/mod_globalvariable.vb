' Holds the process-wide state shared by the service's modules: licence data and option flags
' filled by fkt_SerialCheckOK, program paths and names filled by fkt_ReadVersion, switches set by
' ProcessCommandArgs, the culture separators, and the shared helper objects clsLog and clsFU. Most
' values keep their initial value until the startup calls in mod_function overwrite them, so code
' that reads them before fkt_MainRead sees the defaults declared here.
Imports System.Globalization

Module mod_globalvariable

#Region "here is all my globa stuff"

    Public gl_lMutexHandle As Long

    Public gl_iMeasurementcountStart As Integer
    Public gl_iMeasurementcount As Integer

    Public gl_iMathcountStart As Integer
    Public gl_iMathcount As Integer

    Public gl_iExtcountStart As Integer
    Public gl_iExtcount As Integer

    ''' <summary>
    ''' The values run from 0 to 4 in order. The log calls shown pass the like-named enum nested in
    ''' cls_LogEvents, not this one.
    ''' </summary>
    Friend Enum EventFunction
        Events0Main = 0
        Events1Middle
        Events2ScanFunction
        Events3ConvertionFunction
        Events4ProgramFunction
    End Enum

    ''' <summary>
    ''' cLetters holds the German umlauts and ß as well as the ASCII letters, and cWhiteSpaces holds
    ''' space, carriage return, line feed and tab.
    ''' </summary>
    Public Const cLetters As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß"
    Public Const cNumbers As String = "0123456789"
    Public Const cNumbersSigns As String = "-+.,"
    Public Const cSigns As String = "° _%()/*-+.@ "
    Public Const cWhiteSpaces As String = " " & vbCr & vbLf & vbTab

    Public clsLog As New cls_LogEvents
    Public gl_sLicenceName As String
    Public gl_sLicenceSerialno As String
    Public gl_sLicenceSerialnoCry As String
    Public gl_sLicenceDate As String
    Public gl_iLicenceOptionen As Integer
    Public gl_bAdmin As Boolean
    Public gl_bChangeSettings As Boolean

    ''' <summary>
    ''' This starts as True, so the service counts as a demo until fkt_main sets it from the result
    ''' of fkt_SerialCheckOK.
    ''' </summary>
    Public gl_bDemoVersion As Boolean = True
    ''' <summary>
    ''' fkt_SerialCheckOK tries these five product IDs in order, and a pass for any single one is
    ''' enough.
    ''' </summary>
    Public gl_sLicenceProgID As String() = {"M", "R", "S", "T", "C"}

    ''' <summary>
    ''' These six flags start as True and are overwritten from bits 0 to 5 of gl_iLicenceOptionen
    ''' each time fkt_SerialCheckOK runs.
    ''' </summary>
    Public gl_bLicence90Days As Boolean = True
    Public gl_bLicenceOneProject As Boolean = True
    Public gl_bLicenceOption3 As Boolean = True
    Public gl_bLicenceOption4 As Boolean = True
    Public gl_bLicenceOption5 As Boolean = True
    Public gl_bLicenceWelbetorOnly As Boolean = True

    Public gl_sExeName As String = ""
    Public gl_sExeVersion As String = ""
    Public gl_sLocalPCName As String = ""
    Public gl_sPathApplication As String = ""
    Public gl_sPathAllUserApplication As String = ""

    Public gl_bOptionOnlyPrintNotSave As Boolean = False

    Public gl_sLang As String = "de"

    Public gl_sFileInfo(,) As String    'Multi Array Daten
    Public dy_ArrayChNo() As String     'Wert aus iniFile in Array schreiben zum Loopen

    Public gl_bCommandNoSplash As Boolean
    Public gl_bCommandConfig As Boolean
    Public gl_sCommandSourceFile As String
    Public gl_sCommandSubfolder As String
    Public gl_sCommandTargetFile As String
    Public gl_bCommandDebug As Boolean
    Public gl_bCommandStartsFromService As Boolean
    Public gl_sCommandProject As String

    Public dy_sErrorMessage As String = ""
    Public dy_sErrorProzedure As String = ""
    Public gl_sCulture As String = CultureInfo.CurrentCulture.ToString
    Public gl_sSystemListSeparator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
    ''' <summary>
    ''' The gl_sSystem separators use the currency formats, while gl_sDecSeparator and
    ''' gl_sThousSeparator below use the number formats, and the two can differ.
    ''' </summary>
    Public gl_sSystemDecSeparator As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
    Public gl_sSystemThousSeparator As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator
    Public gl_sSystemDateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Public gl_sSystemTimeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
    ''' <summary>
    ''' All these separators are captured once, from the culture current when the module
    ''' initialises, and a later culture change does not update them.
    ''' </summary>
    Public gl_sListSeparator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
    Public gl_sDecSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public gl_sThousSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
    Public gl_sDateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Public gl_sTimeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator

    Public gl_sHelpfile As String = ""
    Public gl_sWebsite As String = "http://www.vendor.example"
    Public gl_iPopupdelaytime As Integer = 5000
    Public gl_sItemDescription As String = ""
    Public gl_sDeviceType As String = ""

    Public gl_dontcopySourcefile As Boolean = False

    Public clsFU As New cls_FileUtilities
    Public clsReg As New cls_NGSRegistry

    Public gl_sProjectName As String = ""
    Public gl_bProjectActive As Boolean = True
    Public gl_iMinute As Integer = 1
    Public gl_iHour As Integer = 12
    Public gl_iWeekday As Integer = 1
    Public gl_iInterval As Integer = 1
    Public gl_bTimeSettingsChange As Boolean = False
    Public gl_bSettingsChange As Boolean = False

    ''' <summary>
    ''' Built when the module initialises, before the path and program name are known;
    ''' fkt_ReadIniSettings sets it again once fkt_ReadVersion has set them.
    ''' </summary>
    Public gl_sIniFile As String = gl_sPathAllUserApplication & gl_sPrgName & ".ini"
    ''' <summary>
    ''' Set at module initialisation and again by fkt_ReadIniSettings, as gl_sIniFile.
    ''' </summary>
    Public gl_sFileStatus As String = gl_sPathAllUserApplication & "Status.ini"
    Public gl_bDebug As Boolean = False


    Public gl_ListScanRoutineData As New List(Of cls_ListScanRoutineData)
    Public gl_ListScanRoutineActiveRunningCounter As New List(Of cls_ListScanRoutineData)
    Public gl_ListScanRoutineDataOld As New List(Of cls_ListScanRoutineData)

    ''' <summary>
    ''' fkt_ReadVersion's error handler increases this counter and puts its value into the logged
    ''' message.
    ''' </summary>
    Public gl_iErrorCounter As Integer = 0
    Public gl_iErrorCounterMAX As Integer = 10

    Public gl_iTerminationTimeMIN As Integer = 5

    ''' <summary>
    ''' Assigning 0 to a String stores "0". This is the mask handed to clsLog before the INI read
    ''' and the default passed to INIRead for [Settings] EventlogRateBit.
    ''' </summary>
    Public gl_sEventlogRate As String = 0

    Public gl_ListConvertFileStack As New List(Of cls_ListConvertFileStack)

    Public gl_iScanRoutineCounter As Integer = 5

    Public gl_sLastError As String
    Public gl_sLastErrorEventlogMessage As String

    Public gl_iInstanceCounterTotal As Integer
    Public gl_iInstanceCounterActive As Integer

#Region "const välues for table Software to write in and out"

    Public gl_sSourcefiledb As String
    Public gl_iFileFormatNum As Integer
    Public gl_sFileExtStr As String

    Public gl_sDyTargetFile As String

#End Region


    Public gl_sLanguageFile As String

#End Region

    ''' <summary>
    ''' The single-instance check in fkt_main uses System.Threading.Mutex rather than these kernel32
    ''' declarations.
    ''' </summary>
    Public Declare Function CreateMutex Lib "kernel32" Alias "CreateMutexA" (ByRef lpMutexAttributes As SECURITY_ATTRIBUTES, ByVal bInitialOwner As Integer, ByVal lpName As String) As Integer
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Integer


    ''' <summary>
    ''' This is passed by reference to CreateMutex; the fields follow the Win32 order, and nLength
    ''' is meant to hold the structure size.
    ''' </summary>
    Public Structure SECURITY_ATTRIBUTES
        Public nLength As Integer
        Public lpSecurityDescriptor As Integer
        Public bInheritHandle As Integer
    End Structure
End Module
