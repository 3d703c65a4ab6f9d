' Holds the program's shared state as module-level fields that code throughout the project reads
' and writes: licence counters, application paths, measurement arrays, language-dependent texts,
' culture separators, report settings, command line switches and the time zone snapshot. It also
' declares the kernel32 mutex calls and creates the shared helper objects clsFU, clsConvert,
' clsLog and clstimezone. Fields with initializers get their values when the module first
' initializes. The path, name and time zone fields stay empty until fkt_ReadVersion and sub_init
' in mod_function fill them.
Imports System.IO
Imports System.Globalization

Imports System.Security.Permissions
Imports System.Runtime.InteropServices


Module mod_globalvariable

#Region "Mutex autorun only in 1 instance"

    ''' <summary>
    ''' Wide enough for the Integer handle that CreateMutex returns.
    ''' </summary>
    Friend gl_lMutexHandle As Long

    ''' <summary>
    ''' Mirrors the Win32 security attributes record as three 32-bit fields in declaration order.
    ''' CreateMutex takes it ByRef, so the API receives the address of the caller's copy.
    ''' </summary>
    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure


    ''' <summary>
    ''' The A alias calls the ANSI entry point, and a Declare String parameter is marshalled as an
    ''' ANSI string to match. The result is the mutex handle, or 0 on failure. When a mutex with
    ''' that name already exists, Windows returns a handle to it and reports ERROR_ALREADY_EXISTS
    ''' through the last error, which is how a second instance can be detected.
    ''' </summary>
    Public Declare Function CreateMutex Lib _
        "kernel32" Alias "CreateMutexA" _
        (ByRef lpMutexAttributes As SECURITY_ATTRIBUTES, _
        ByVal bInitialOwner As Integer, _
        ByVal lpName As String) As Integer

    ''' <summary>
    ''' Releases a handle such as one from CreateMutex. A nonzero result means success.
    ''' </summary>
    Public Declare Function CloseHandle Lib "kernel32" _
        (ByVal hObject As IntPtr) As Integer

#End Region

#Region "Licence"

    Friend gl_bDemoVersion As Boolean = True
    Friend gl_iMeasurementcountStart As Integer
    Friend gl_iMeasurementcount As Integer
    Friend gl_iMathcountStart As Integer        'Alte Math chanel
    Friend gl_iMathcount As Integer             'Aenderung wird nach Start angezeigt und unwirksam
    Friend gl_iExtcountStart As Integer         'Alte Ext chanel
    Friend gl_iExtcount As Integer              'Aenderung wird nach Start angezeigt und unwirksam

    Friend gl_sLicenceName As String                        'lizenzierte user
    Friend gl_sLicenceSerialno As String                    'lizenzierte Seriennummer
    Friend gl_sLicenceSerialnoCry As String                    'lizenzierte Seriennummer
    Friend gl_sLicenceDate As String                    'Letzte Prüfdatum

    Friend gl_iLicenceOptionen As Integer               'Anzahl ExtChannelCount die gelesen werden müssen !!! wird in cls_plc_RevFiFo definiert
    Friend gl_bOptionOnlyPrintNotSave As Integer
    Friend gl_sLicenceProgID() As String = {"R"}
#End Region

    ''' <summary>
    ''' Set by fkt_ReadVersion from cls_FileUtilities.isAdministrator.
    ''' </summary>
    Friend gl_bAdmin As Boolean
    Friend gl_bChangeSettings As Boolean                               'setup file is changed and must be saved

    ''' <summary>
    ''' fkt_ReadVersion fills these: gl_sAppExeName comes from FileOnly applied to the full
    ''' executable name that gl_sExeName keeps.
    ''' </summary>
    Friend gl_sAppExeName As String = ""
    Friend gl_sExeName As String = ""
    Friend gl_sExeVersion As String = ""
    Friend gl_sLocalPCName As String = ""

    ''' <summary>
    ''' After fkt_ReadVersion this ends with a backslash, added through clsFU.AddBackSlash, so file
    ''' names can be appended directly.
    ''' </summary>
    Friend gl_sPathApplication As String = ""
    ''' <summary>
    ''' fkt_ReadVersion builds this from the common application data folder, the program name and a
    ''' trailing backslash. sub_init then uses it as clsLog's default path when clsLog has none.
    ''' </summary>
    Friend gl_sPathAllUserApplication As String = ""

    ''' <summary>
    ''' Code inside mod_function reads that module's own field of this name, which starts at 9,
    ''' instead of this one.
    ''' </summary>
    Friend gl_iEventlogRate As Integer = 0                      'windows eventlog

    Friend dy_sErrorMessage As String = ""
    Friend dy_sErrorProzedure As String = ""
    Friend dy_sFileType As String = ""                  'file type of the last DXADV file read (hex)

#Region "Measurement data arrays"
    ''' <summary>
    ''' None of these arrays has bounds here, so each is Nothing until assigned and must be sized
    ''' before it is indexed. The Double(,) and String(,) ones take a pair of indexes.
    ''' </summary>
    Friend dy_messdatetimearray As String()
    Friend dy_messdatearray As String()
    Friend dy_messtimearray As String()
    Friend dy_messtimearrayeasy As String()
    Friend dy_messtimearraymsec As String()
    Friend dy_messdataarrayChannelmin As Double(,)
    Friend dy_messdataarrayChannelmax As Double(,)
    Friend gl_sFileInfo As String(,)
    Friend dy_ArrayChNo As String()
    Friend dy_dateAlarmStatusarray As String(,)
    Friend dy_ArrayLinearScaleFlag As Integer()
    Friend dy_ArrayChannellogMin As Integer()
    Friend dy_ArrayChannellogMax As Integer()
    Friend dy_ArrayDisplayMin As Double()
    Friend dy_ArrayDisplayMax As Double()
    Friend dy_ArrayDisplayLogMin As Integer()
    Friend dy_ArrayDisplayLogMax As Integer()
#End Region

#Region "GLOBAL Variable sprach file abhängig"

    ''' <summary>
    ''' Every language-dependent text starts as an empty string, so any text composed from them
    ''' before they are assigned comes out with blanks.
    ''' </summary>
    Friend ti_R As String = ""
    Friend ti_O As String = ""
    Friend ti_B As String = ""
    Friend ti_C As String = ""
    Friend ti_C1 As String = ""
    Friend ti_C2 As String = ""
    Friend ti_C3 As String = ""
    Friend ti_L As String = ""
    Friend ti_LL As String = ""
    Friend ti_LLL As String = ""
    Friend ti_LLLL As String = ""
    Friend ti_F As String = ""
    Friend ti_DD As String = ""
    Friend ti_MM As String = ""
    Friend ti_YY As String = ""
    Friend ti_YYYY As String = ""
    Friend ti_HH As String = ""
    Friend ti__mm As String = ""
    Friend ti_SS As String = ""
    Friend ti_S As String = ""                                      ' time zone in h

    Friend ti_1 As String = ""
    Friend ti_2 As String = ""
    Friend ti_3 As String = ""
    Friend ti_4 As String = ""
    Friend ti_5 As String = ""
    Friend ti_6 As String = ""
    Friend ti_7 As String = ""
    Friend ti_8 As String = ""
    Friend ti_9 As String = ""
    Friend ti_10 As String = ""
    Friend ti_11 As String = ""
    Friend ti_12 As String = ""
    Friend ti_13 As String = ""
    Friend ti_14 As String = ""
    Friend ti_15 As String = ""
    Friend ti_16 As String = ""
    Friend ti_17 As String = ""
    Friend ti_18 As String = ""
    Friend ti_19 As String = ""
    Friend ti_20 As String = ""
    Friend ti_21 As String = ""
    Friend ti_22 As String = ""
    Friend ti_23 As String = ""
    Friend ti_24 As String = ""
    Friend ti_25 As String = ""
    Friend ti_26 As String = ""
    Friend ti_27 As String = ""
    Friend ti_28 As String = ""
    Friend ti_29 As String = ""
    Friend ti_30 As String = ""
    Friend ti_31 As String = ""

    Friend ti_32 As String = ""
    Friend ti_33 As String = ""
    Friend ti_34 As String = ""
    Friend ti_35 As String = ""
    Friend ti_36 As String = ""


#End Region

#Region "GLOBAL Variable culture "
    ''' <summary>
    ''' Captured once when the module initializes, from the culture of the thread that first touches
    ''' the module. Later culture changes do not update any field in this region.
    ''' </summary>
    Friend gl_sCultureOriginal As String = CultureInfo.CurrentCulture.ToString
    ''' <summary>
    ''' Keeps the CultureInfo object itself, while gl_sCultureOriginal keeps only its name as text.
    ''' </summary>
    Friend gl_CultureOriginal As CultureInfo = CultureInfo.CurrentCulture
    Friend gl_sSystemListSeparator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator                    ', Argumente Trennzeichen
    ''' <summary>
    ''' These use the currency separators, while gl_sDecSeparator and gl_sThousSeparator below use
    ''' the number separators. In some cultures the two differ.
    ''' </summary>
    Friend gl_sSystemDecSeparator As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator      '.Trennzeichen für Dezimalstellen für Währungen.
    Friend gl_sSystemThousSeparator As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator                 'Trennzeichen für Zahlengruppierung für Währungen.
    Friend gl_sSystemDateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator              'Benutzerdefiniertes Datumsgliederungssymbol.
    Friend gl_sSystemTimeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator              'Benutzerdefiniertes Zeitgliederungssymbol.

    Friend gl_sListSeparator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator                          ', Argumente Trennzeichen
    ''' <summary>
    ''' ReplaceDec and SetCommaAndFormat read the current culture directly at each call instead of
    ''' this captured value.
    ''' </summary>
    Friend gl_sDecSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator              '.Trennzeichen für Dezimalstellen für Zahlen.
    Friend gl_sThousSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator              'Trennzeichen für Zahlengruppierung für Zahlen.
    Friend gl_sDateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator                    'Benutzerdefiniertes Datumsgliederungssymbol.
    Friend gl_sTimeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator                    'Benutzerdefiniertes Zeitgliederungssymbol.

    Friend gl_sHelpfile As String = ""
    Friend gl_sWebsite As String = "http://www.welbetor.com"
    Friend gl_iPopupdelaytime As Integer = 5000
#End Region

#Region "Settings file extra in DYViewer"

    Friend gl_sItemDescription As String = ""
    Friend gl_sDeviceType As String = ""        '(+1) r = plc or o = ols programm personal computer

    ''' <summary>
    ''' All channel counts and start numbers are Integer, despite the l prefix.
    ''' </summary>
    Friend gl_lMeasChannelCount As Integer = 48        'Type: Integer, number of measurement channels MATH
    Friend gl_lMathChannelCount As Integer = 160       'Type: Integer, number of computation and alarm channels
    Friend gl_lExtChannelCount As Integer = 320        'Type: Integer, number of computation channels
    Friend gl_lMathChannelStart As Integer = 101
    Friend gl_lExtChannelStart As Integer = 201
    Friend gl_lCtrChannelStart As Integer = 0           ' csv files with 999
    Friend gl_lCtrChannelCount As Integer = 0           ' csv files with 999

    Friend gl_sSampleRate As String = ""                'innerhalb einer fifo sep samplerate
    Friend gl_sStartDate As String = ""                 'innerhalb einer fifo sep samplerate
    Friend gl_sStartTimeMsec As String = ""             'innerhalb einer fifo sep samplerate

    Friend gl_dontcopySourcefile As Boolean = False     'DY viewer _ used register file do not copy !

#End Region


#Region "Class"
        ''' <summary>
        ''' fkt_ReadVersion uses this shared instance for AddBackSlash, and its own local
        ''' cls_FileUtilities for FileOnly and isAdministrator.
        ''' </summary>
        Friend clsFU As New cls_FileUtilities
        Friend clsConvert As New cls_convert

#End Region

#Region "Command line"
    ''' <summary>
    ''' None of these has an initializer, so the Boolean switches start False and the strings start
    ''' as Nothing.
    ''' </summary>
    Friend gl_bCommandNoSplash As Boolean
    Friend gl_bCommandConfig As Boolean
    Friend gl_sCommandSourceFile As String
    Friend gl_sCommandSubfolder As String
    Friend gl_sCommandTargetFile As String
    Friend gl_bCommandDebug As Boolean
    Friend gl_bCommandStartsFromService As Boolean
    Friend gl_sCommandProject As String
#End Region

#Region "settingsfile"
    ''' <summary>
    ''' Initial values: the project is active, measurement data is on, start row and column are 1,
    ''' and the other report options are off.
    ''' </summary>
    Friend gl_sProjectName As String = ""
    Friend gl_bProjectActive As Boolean = True
    Friend gl_bBinfilemodusMOVEnoconversion As Boolean = False
    Friend gl_sFormatfile As String = "*.*"
    Friend gl_bRunExcelmakro As Boolean = False
    Friend gl_bMesurementdata As Boolean = True
    Friend gl_btimeselection As Boolean = False
    Friend gl_bScaleInfoInclusive As Boolean = False         'SAP
    Friend gl_bAlarm As Boolean = False
    Friend gl_bEvents As Boolean = False
    Friend gl_bAudittrail As Boolean = False
    Friend gl_bSignature As Boolean = False
    Friend gl_bControlevents As Boolean = False
    Friend gl_bControlPV As Boolean = False

    Friend gl_bPrinter1 As Boolean = False
    Friend gl_bPrinter2 As Boolean = False
    Friend gl_bDelreportfile As Boolean = False
    Friend gl_bPrinterorientationLand As Boolean = False

    Friend gl_bExcelsourcefileAlEvSeparate As Boolean = False
    Friend gl_bTimeSettingsChange As Boolean = False                   'time selection is changed
    Friend gl_bSettingsChange As Boolean = False                       'setup file is changed and must be saved
    Friend gl_iStartRow As Integer = 1
    Friend gl_iStartCol As Integer = 1

    ''' <summary>
    ''' Computed once from gl_sPathAllUserApplication and gl_sPrgName as they stand when the module
    ''' initializes. It does not follow later changes to either field unless it is assigned again.
    ''' </summary>
    Friend gl_sIniFile As String = gl_sPathAllUserApplication & gl_sPrgName & ".ini"
    Friend gl_sSourcepath As String
    Friend gl_sTargetpath As String
    Friend gl_sTargetpathsourcefile As String
    Friend gl_iBinfilemodus As Integer
    Friend gl_arFormatfile() As String
    '---------------------------------------------------------- - ---------
    Friend gl_sTargetname As String

    '---------------------------------------------------------- - ---------
    Friend gl_sSourceFileExt As String
    '---------------------------------------------------------- - ---------

    Friend gl_sTargetnamebinfile As String
    Friend gl_iTargetformat As Integer
    Friend gl_sTargetFileExtension As String
    '---------------------------------------------------------- - ---------

    '---------------------------------------------------------- - ---------
    Friend gl_sExcelsourcefile As String
    Friend gl_sChannelcsv As String
    ''' <summary>
    ''' Nothing until assigned, like the other settings fields here that have no initializer.
    ''' </summary>
    Friend gl_sArrayChannelcsv As String()
    Friend gl_sTimestart As String
    Friend gl_sTimestop As String
    Friend gl_sPrinter1 As String
    Friend gl_sPrinter2 As String
    Friend gl_sPrintpage As String
    Friend gl_sTargetnameAlEv As String
    '---------------------------------------------------------- - ---------
    Friend gl_sExcelsourcefileAlEv As String

    Friend gl_sUserdef1 As String
    Friend gl_sUserdef2 As String
    Friend gl_sUserdef3 As String
    Friend gl_sUserdef4 As String
    Friend gl_sSourcefiledb As String

#End Region

#Region "csv export constants"

    Friend gl_iFileFormatNum As Integer                             'export to single channel file = 2 or combined file = 1
    Friend gl_sFileExtStr As String
    Friend gl_iExcelVersion As Integer

#End Region

#Region "DCC file export and grafic diagrams"

    Friend gl_sDyTargetFile As String       'dy folder and filename is located in a dc2 folder

#End Region

#Region "LanguageFile"
    Friend gl_sLanguageFile As String
#End Region

#Region "UTC Time"
    ''' <summary>
    ''' sub_init fills these once from clstimezone, so they describe the PC clock and time zone at
    ''' that call, not the current moment.
    ''' </summary>
    Public gl_dtPCCurrentUTC As Date
    Public gl_iPCCurrentOffset As Integer
    Public gl_dtPCCurrentTimeZone As TimeZone
    Public gl_bPCDaylightSavingTimeIsSet As Boolean
    Public gl_sPCCurTimeZoneName As String

#End Region


#Region "LogEvents"
    ''' <summary>
    ''' Created when the module initializes and shared across the program. sub_init sets its
    ''' application name, log path and rate only where those are still unset, and each catch block
    ''' in mod_function logs through it.
    ''' </summary>
    Public clsLog As New cls_LogEvents
    ''' <summary>
    ''' Read by sub_init to fill the UTC time fields above.
    ''' </summary>
    Public clstimezone As New cls_timezone

#End Region


End Module
