' Binds the native DllGXFileAccess library so VB code can open a recorder data file and read its
' header, channels, groups, messages, alarms, images, logs and sample values. Constants name the
' codes the natives take and return, module fields give callers shared storage, and Declare
' statements bind the entry points. DllGXFAOpenFile comes first: it yields the handle every other
' call takes and stores the path that AllocBuffer prefills text buffers with. Each text wrapper
' allocates a Unicode buffer sized from a DLLGXFA_CNUM_ constant, passes its address, copies the
' text back with PtrToStringUni, frees the buffer and returns the native status unchanged. The Ex
' readers at the end turn per-sample requests into value-count calls and return new arrays.
Option Strict Off
Option Explicit On

Module DLLGXFileAccess
	
	''' <summary>
	''' Two 32-bit halves, low first. A VB Structure keeps its fields in declaration order, so a
	''' native written against the same layout can fill it in place when it is passed ByRef. No code
	''' in this module joins the halves into one number.
	''' </summary>
	Structure GXFATime64
		Dim low As Integer
		Dim high As Integer
	End Structure
	
	''' <summary>
	''' Same two-Integer layout as GXFATime64; the natives return serials, left and right data
	''' indexes and group IDs in it by reference.
	''' </summary>
	Structure GXFAInt64
		Dim low As Integer
		Dim high As Integer
	End Structure
	
	'structures for DLL
	Structure _GUID
		Dim Data1 As UInteger
		Dim Data2 As UShort
		Dim Data3 As UShort
		Dim Data4 As Char
	End Structure
	
	
	'Error code
	Friend Const DLLGXFA_ERR_Success As Short = 0
	''' <summary>
	''' Status codes the natives return. The text wrappers pass the code back untouched, so callers
	''' compare the result against these constants directly, with 0 meaning success and -1 the
	''' catch-all.
	''' </summary>
	Friend Const DLLGXFA_ERR_Open As Short = 1
	Friend Const DLLGXFA_ERR_Read As Short = 2
	Friend Const DLLGXFA_ERR_Seek As Short = 3
	Friend Const DLLGXFA_ERR_Version As Short = 4
	Friend Const DLLGXFA_ERR_NotReady As Short = 5
	Friend Const DLLGXFA_ERR_Index As Short = 6
	Friend Const DLLGXFA_ERR_Unknown As Short = - 1
	
	' char num
	Friend Const DLLGXFA_CNUM_ModeCode As Short = 24
	''' <summary>
	''' Widths in characters, not bytes. AllocBuffer adds one character for the terminating NUL, so
	''' a ModeCode field of 24 is padded to 25 characters and allocated as 26 UTF-16 units (52
	''' bytes) with the terminator that StringToHGlobalUni appends.
	''' </summary>
	Friend Const DLLGXFA_CNUM_FileHeader As Short = 256
	Friend Const DLLGXFA_CNUM_HardwareID As Short = 40
	Friend Const DLLGXFA_CNUM_UserName As Short = 32
	Friend Const DLLGXFA_CNUM_BatchName As Short = 48
	Friend Const DLLGXFA_CNUM_BatchComment As Short = 56
	Friend Const DLLGXFA_CNUM_BatchTitle As Short = 24
	Friend Const DLLGXFA_CNUM_BatchText As Short = 72
	Friend Const DLLGXFA_CNUM_Message As Short = 40
	Friend Const DLLGXFA_CNUM_GroupName As Short = 32
	Friend Const DLLGXFA_CNUM_ChannelName As Short = 24
	Friend Const DLLGXFA_CNUM_TagNo As Short = 24
	Friend Const DLLGXFA_CNUM_TagComment As Short = 40
	Friend Const DLLGXFA_CNUM_Unit As Short = 16
	Friend Const DLLGXFA_CNUM_DigitChLabel As Short = 16
	Friend Const DLLGXFA_CNUM_UserId As Short = 32
	Friend Const DLLGXFA_CNUM_Password As Short = 32
	Friend Const DLLGXFA_CNUM_SigninTitle As Short = 24
	Friend Const DLLGXFA_CNUM_SigninComment As Short = 40
	Friend Const DLLGXFA_CNUM_SubLogDetail As Short = 256
	''' <summary>
	''' Public Integer widths, used the same way by the module, control-loop tag and program-pattern
	''' wrappers near the end of the module.
	''' </summary>
	Public Const DLLGXFA_CNUM_ModuleType As Integer = 40
	Public Const DLLGXFA_CNUM_ModuleSerial As Integer = 40
	Public Const DLLGXFA_CNUM_ModuleVersion As Integer = 40
	Public Const DLLGXFA_CNUM_ModuleOption As Integer = 40
	Public Const DLLGXFA_CNUM_LoopTagNo As Integer = 32
	Public Const DLLGXFA_CNUM_LoopTagComment As Integer = 48
	Public Const DLLGXFA_CNUM_ProgPatternName As Integer = 64
	
	'CRC status
	Friend Const DLLGXFA_CRCSTS_NoCheck As Short = - 1
	''' <summary>
	''' NoCheck is -1 and Error is 1, so a plain nonzero test on crcStatus cannot tell a failed
	''' check from a skipped one; compare against these names.
	''' </summary>
	Friend Const DLLGXFA_CRCSTS_Normal As Short = 0
	Friend Const DLLGXFA_CRCSTS_Error As Short = 1
	
	'File type
	Friend Const DLLGXFA_FTYPE_Unknown As Short = 0
	''' <summary>
	''' The Ex readers' summary says display files carry a min and a max per sample while event
	''' files carry one value. Passing bOneValuePerSample = (fileType = DLLGXFA_FTYPE_Event)
	''' therefore matches that layout.
	''' </summary>
	Friend Const DLLGXFA_FTYPE_Display As Short = 1
	Friend Const DLLGXFA_FTYPE_Event As Short = 2
	
	'Start factor
	Friend Const DLLGXFA_SFACTOR_Unknown As Short = 0
	''' <summary>
	''' Codes for the startFactor output of GetConnectInfo. The end-factor set below reuses the same
	''' numbers for the same names, 0 through 6.
	''' </summary>
	Friend Const DLLGXFA_SFACTOR_User As Short = 1
	Friend Const DLLGXFA_SFACTOR_Auto As Short = 2
	Friend Const DLLGXFA_SFACTOR_Power As Short = 3
	Friend Const DLLGXFA_SFACTOR_Trigger As Short = 4
	Friend Const DLLGXFA_SFACTOR_Running As Short = 5
	Public Const DLLGXFA_SFACTOR_FPGA As Short = 6
	
	'End factor
	Friend Const DLLGXFA_EFACTOR_Unknown As Short = 0
	Friend Const DLLGXFA_EFACTOR_User As Short = 1
	Friend Const DLLGXFA_EFACTOR_Auto As Short = 2
	Friend Const DLLGXFA_EFACTOR_Power As Short = 3
	Friend Const DLLGXFA_EFACTOR_Trigger As Short = 4
	Friend Const DLLGXFA_EFACTOR_Running As Short = 5
	Public Const DLLGXFA_EFACTOR_FPGA As Short = 6
	
	'Start&End action
	Friend Const DLLGXFA_ACTION_Unknown As Short = 0
	''' <summary>
	''' Codes for the startAction and stopAction outputs of GetUserActionInfo, numbered 0 to 10
	''' without gaps.
	''' </summary>
	Friend Const DLLGXFA_ACTION_Invalid As Short = 1
	Friend Const DLLGXFA_ACTION_Key As Short = 2
	Friend Const DLLGXFA_ACTION_Remote As Short = 3
	Friend Const DLLGXFA_ACTION_Comm As Short = 4
	Friend Const DLLGXFA_ACTION_Event As Short = 5
	Friend Const DLLGXFA_ACTION_System As Short = 6
	Friend Const DLLGXFA_ACTION_Serial As Short = 7
	Friend Const DLLGXFA_ACTION_User As Short = 8
	Friend Const DLLGXFA_ACTION_External As Short = 9
	Friend Const DLLGXFA_ACTION_Web As Short = 10
	
	'Data states
	Friend Const DLLGXFA_DATASTS_Normal As Short = 0
	''' <summary>
	''' Per-sample status values that DllGXFAGetStatus writes into its Integer array, one for each
	''' sample requested.
	''' </summary>
	Friend Const DLLGXFA_DATASTS_PlusOver As Short = 1
	Friend Const DLLGXFA_DATASTS_MinusOver As Short = 2
	Friend Const DLLGXFA_DATASTS_Skip As Short = 3
	Friend Const DLLGXFA_DATASTS_Illegal As Short = 4
	Friend Const DLLGXFA_DATASTS_Error As Short = 5
	Friend Const DLLGXFA_DATASTS_Invalid As Short = 6
	'GMX2000
	Friend Const DLLGXFA_DATASTS_PlusBurnout As Short = 7
	Friend Const DLLGXFA_DATASTS_MinusBurnout As Short = 8
	Friend Const DLLGXFA_DATASTS_NaN As Short = 9
	Friend Const DLLGXFA_DATASTS_Nodata As Short = 10
	
	'Y axis type
	Friend Const DLLGXFA_YTYPE_Unknown As Short = 0
	''' <summary>
	''' Values for the yAxisType output of DllGXFAGetGroupChInfo.
	''' </summary>
	Friend Const DLLGXFA_YTYPE_Linear As Short = 1
	Friend Const DLLGXFA_YTYPE_Log As Short = 2
	
	'Channel type
	Friend Const DLLGXFA_CHTYPE_Unknown As Short = 0
	''' <summary>
	''' Values for the chType output of GetChannelInfo. DllGXFAGetChannelNumInfo reports separate
	''' measNum, mathNum and commNum counts that line up with Meas, Math and Comm.
	''' </summary>
	Friend Const DLLGXFA_CHTYPE_Meas As Short = 1
	Friend Const DLLGXFA_CHTYPE_Math As Short = 2
	Friend Const DLLGXFA_CHTYPE_Comm As Short = 3
	
	'Data type
	Friend Const DLLGXFA_DATATYPE_Unknown As Short = 0
	''' <summary>
	''' Bool, Short and Long line up with the three value readers at the end of the module; the
	''' Short reader still hands back Integer elements.
	''' </summary>
	Friend Const DLLGXFA_DATATYPE_Bool As Short = 1
	Friend Const DLLGXFA_DATATYPE_Short As Short = 2
	Friend Const DLLGXFA_DATATYPE_Long As Short = 3
	Public Const DLLGXFA_DATATYPE_Float As Short = 4
    Public Const DLLGXFA_DATATYPE_Int64 As Short = 5
	
	'Scale format
	Friend Const DLLGXFA_SCALEFMT_Linear As Short = 0
	''' <summary>
	''' GetChannelInfo returns a Double linear range and an Integer log range alongside scaleFmt,
	''' and these two codes name the formats.
	''' </summary>
	Friend Const DLLGXFA_SCALEFMT_LogDirect As Short = 1
	
	'Alarm status
	Friend Const DLLGXFA_ALMSTS_On As Short = 0
	''' <summary>
	''' Values for the status output of DllGXFAGetAlarmInfo and DllGXFAGetCtrlAlarmInfo.
	''' </summary>
	Friend Const DLLGXFA_ALMSTS_Off As Short = 1
	Friend Const DLLGXFA_ALMSTS_Ack As Short = 2
	
	'Alarm level
	Friend Const DLLGXFA_ALMLEVEL_01 As Short = 1
	''' <summary>
	''' Levels are single bits and combine with Or: 01 Or 03 is 1 Or 4 = 5, and All is 1 Or 2 Or 4
	''' Or 8 = 15. Test one level with (mask And DLLGXFA_ALMLEVEL_02) &lt;&gt; 0 rather than with
	''' equality.
	''' </summary>
	Friend Const DLLGXFA_ALMLEVEL_02 As Short = 2
	Friend Const DLLGXFA_ALMLEVEL_03 As Short = 4
	Friend Const DLLGXFA_ALMLEVEL_04 As Short = 8
	Friend Const DLLGXFA_ALMLEVEL_All As Short = 15
	
	'Alarm type
	Friend Const DLLGXFA_ALMTYPE_Off As Short = 0
	''' <summary>
	''' Channel alarm types. The control-loop set that follows also starts at 0, so the same number
	''' means different things in the two sets; pick the set by the call the value came from.
	''' </summary>
	Friend Const DLLGXFA_ALMTYPE_High As Short = 1
	Friend Const DLLGXFA_ALMTYPE_Low As Short = 2
	Friend Const DLLGXFA_ALMTYPE_RateHigh As Short = 3
	Friend Const DLLGXFA_ALMTYPE_RateLow As Short = 4
	Friend Const DLLGXFA_ALMTYPE_DelayHigh As Short = 5
	Friend Const DLLGXFA_ALMTYPE_DelayLow As Short = 6
	Friend Const DLLGXFA_ALMTYPE_DiffHigh As Short = 7
	Friend Const DLLGXFA_ALMTYPE_DiffLow As Short = 8
	''' <summary>
	''' Control-loop alarm types for the alarmType outputs of DllGXFAGetCtrlAlarmInfo and
	''' DllGXFAGetCtrlLogInfo, numbered 0 to 25.
	''' </summary>
	Public Const DLLGXFA_CTRLALMTYPE_Off As Short = 0
	Public Const DLLGXFA_CTRLALMTYPE_PVH As Short = 1
	Public Const DLLGXFA_CTRLALMTYPE_PVL As Short = 2
	Public Const DLLGXFA_CTRLALMTYPE_SPH As Short = 3
	Public Const DLLGXFA_CTRLALMTYPE_SPL As Short = 4
	Public Const DLLGXFA_CTRLALMTYPE_DVH As Short = 5
	Public Const DLLGXFA_CTRLALMTYPE_DVL As Short = 6
	Public Const DLLGXFA_CTRLALMTYPE_DVO As Short = 7
	Public Const DLLGXFA_CTRLALMTYPE_DVI As Short = 8
	Public Const DLLGXFA_CTRLALMTYPE_TSH As Short = 9
	Public Const DLLGXFA_CTRLALMTYPE_TSL As Short = 10
	Public Const DLLGXFA_CTRLALMTYPE_TSDH As Short = 11
	Public Const DLLGXFA_CTRLALMTYPE_TSDL As Short = 12
	Public Const DLLGXFA_CTRLALMTYPE_TSDO As Short = 13
	Public Const DLLGXFA_CTRLALMTYPE_TSDI As Short = 14
	Public Const DLLGXFA_CTRLALMTYPE_OTH As Short = 15
	Public Const DLLGXFA_CTRLALMTYPE_OTL As Short = 16
	Public Const DLLGXFA_CTRLALMTYPE_PVR As Short = 17
	Public Const DLLGXFA_CTRLALMTYPE_pDH As Short = 18
	Public Const DLLGXFA_CTRLALMTYPE_pDL As Short = 19
	Public Const DLLGXFA_CTRLALMTYPE_pDO As Short = 20
	Public Const DLLGXFA_CTRLALMTYPE_pDI As Short = 21
	Public Const DLLGXFA_CTRLALMTYPE_pTSDH As Short = 22
	Public Const DLLGXFA_CTRLALMTYPE_pTSDL As Short = 23
	Public Const DLLGXFA_CTRLALMTYPE_pTSDO As Short = 24
	Public Const DLLGXFA_CTRLALMTYPE_pTSDI As Short = 25
	
	'Control Mode status+
	Public Const DLLGXFA_CTRLMODESTS_INVALID As Integer = - 1
	''' <summary>
	''' INVALID is -1; the rest run from 0 to 22, and from AT_ON on most come as ON/OFF pairs on
	''' consecutive numbers.
	''' </summary>
	Public Const DLLGXFA_CTRLMODESTS_LOCAL As Integer = 0
	Public Const DLLGXFA_CTRLMODESTS_REMOTE As Integer = 1
	Public Const DLLGXFA_CTRLMODESTS_PROGRAM As Integer = 2
	Public Const DLLGXFA_CTRLMODESTS_AUTO As Integer = 3
	Public Const DLLGXFA_CTRLMODESTS_MANUAL As Integer = 4
	Public Const DLLGXFA_CTRLMODESTS_CASCADE As Integer = 5
	Public Const DLLGXFA_CTRLMODESTS_RUN As Integer = 6
	Public Const DLLGXFA_CTRLMODESTS_STOP As Integer = 7
	Public Const DLLGXFA_CTRLMODESTS_AT_ON As Integer = 8
	Public Const DLLGXFA_CTRLMODESTS_AT_OFF As Integer = 9
	Public Const DLLGXFA_CTRLMODESTS_STAND_BY_ON As Integer = 10
	Public Const DLLGXFA_CTRLMODESTS_STAND_BY_OFF As Integer = 11
	Public Const DLLGXFA_CTRLMODESTS_PROG_RUN As Integer = 12
	Public Const DLLGXFA_CTRLMODESTS_PROG_RESET As Integer = 13
	Public Const DLLGXFA_CTRLMODESTS_HOLD_ON As Integer = 14
	Public Const DLLGXFA_CTRLMODESTS_HOLD_OFF As Integer = 15
	Public Const DLLGXFA_CTRLMODESTS_WAIT_ON As Integer = 16
	Public Const DLLGXFA_CTRLMODESTS_WAIT_OFF As Integer = 17
	Public Const DLLGXFA_CTRLMODESTS_ADVANCE As Integer = 18
	Public Const DLLGXFA_CTRLMODESTS_PEPV_ON As Integer = 19
	Public Const DLLGXFA_CTRLMODESTS_PEPV_OFF As Integer = 20
	Public Const DLLGXFA_CTRLMODESTS_PETIME_ON As Integer = 21
	Public Const DLLGXFA_CTRLMODESTS_PETIME_OFF As Integer = 22
	
	'Image format
	Friend Const DLLGXFA_IMGFMT_Png As Short = 0
	''' <summary>
	''' Codes for the format output of GetImageInfo, which arrives as an Integer.
	''' </summary>
	Friend Const DLLGXFA_IMGFMT_Jpg As Short = 1
	Friend Const DLLGXFA_IMGFMT_Bmp As Short = 2
	
	'Login mode
	Friend Const DLLGXFA_LOGINMODE_None As Short = 0
	''' <summary>
	''' Values for the loginMode output of the login-user readers, plain and Ex.
	''' </summary>
	Friend Const DLLGXFA_LOGINMODE_Key As Short = 1
	Friend Const DLLGXFA_LOGINMODE_Com As Short = 2
	Friend Const DLLGXFA_LOGINMODE_Web As Short = 3
	Friend Const DLLGXFA_LOGINMODE_KeyCom As Short = 4
	
	'Signin authority
	Friend Const DLLGXFA_SIGNINAUTH_Invalid As Short = - 1
	''' <summary>
	''' Invalid is -1 and Off is 0; the levels are 1 to 3, and All stands apart from them.
	''' </summary>
	Friend Const DLLGXFA_SIGNINAUTH_Off As Short = 0
	Friend Const DLLGXFA_SIGNINAUTH_Level1 As Short = 1
	Friend Const DLLGXFA_SIGNINAUTH_Level2 As Short = 2
	Friend Const DLLGXFA_SIGNINAUTH_Level3 As Short = 3
	Friend Const DLLGXFA_SIGNINAUTH_All As Short = 7
	
	'Account status
	Friend Const DLLGXFA_ACCOUNTSTS_Disabled As Short = 0
	''' <summary>
	''' Values for the accountSts output of the login-user readers.
	''' </summary>
	Friend Const DLLGXFA_ACCOUNTSTS_Active As Short = 1
	
	'Account level
	Friend Const DLLGXFA_ACCOUNTLEVEL_Invalid As Short = - 1
	''' <summary>
	''' Values for the accountLevel output; Invalid is -1, so test against Normal or Admin
	''' explicitly.
	''' </summary>
	Friend Const DLLGXFA_ACCOUNTLEVEL_Normal As Short = 0
	Friend Const DLLGXFA_ACCOUNTLEVEL_Admin As Short = 1
	
	'Signin status
	Friend Const DLLGXFA_SIGNINSTS_None As Short = - 1
	''' <summary>
	''' Values for the signinSts output of GetSignatureInfo; None is -1.
	''' </summary>
	Friend Const DLLGXFA_SIGNINSTS_Pass As Short = 0
	Friend Const DLLGXFA_SIGNINSTS_Fail As Short = 1
	
	'Log factor
	Friend Const DLLGXFA_LOGFACTOR_None As Short = 0
	''' <summary>
	''' Values for the factor output of GetLogInfo, numbered 0 to 9.
	''' </summary>
	Friend Const DLLGXFA_LOGFACTOR_Key As Short = 1
	Friend Const DLLGXFA_LOGFACTOR_Remote As Short = 2
	Friend Const DLLGXFA_LOGFACTOR_Com As Short = 3
	Friend Const DLLGXFA_LOGFACTOR_Event As Short = 4
	Friend Const DLLGXFA_LOGFACTOR_System As Short = 5
	Friend Const DLLGXFA_LOGFACTOR_Serial As Short = 6
	Friend Const DLLGXFA_LOGFACTOR_External As Short = 7
	Friend Const DLLGXFA_LOGFACTOR_PCSoft As Short = 8
	Friend Const DLLGXFA_LOGFACTOR_Web As Short = 9
	
	'Log exec
	Friend Const DLLGXFA_LOGEXEC_PowerOn As Short = 0
	''' <summary>
	''' Values for the action output of GetLogInfo. They run from 0 to 80, and the separate-init
	''' code at the end is 85.
	''' </summary>
	Friend Const DLLGXFA_LOGEXEC_PowerOff As Short = 1
	Friend Const DLLGXFA_LOGEXEC_Login As Short = 2
	Friend Const DLLGXFA_LOGEXEC_Logout As Short = 3
	Friend Const DLLGXFA_LOGEXEC_NewTime As Short = 4
	Friend Const DLLGXFA_LOGEXEC_TimeChange As Short = 5
	Friend Const DLLGXFA_LOGEXEC_SNTPTimeChange As Short = 6
	Friend Const DLLGXFA_LOGEXEC_DSTStart As Short = 7
	Friend Const DLLGXFA_LOGEXEC_DSTEnd As Short = 8
	Friend Const DLLGXFA_LOGEXEC_TimeChangeStart As Short = 9
	Friend Const DLLGXFA_LOGEXEC_TimeChangeEnd As Short = 10
	Friend Const DLLGXFA_LOGEXEC_Error As Short = 11
	Friend Const DLLGXFA_LOGEXEC_ADCorrect As Short = 12
	Friend Const DLLGXFA_LOGEXEC_DisableUser As Short = 13
	Friend Const DLLGXFA_LOGEXEC_MoveMode As Short = 14
	Friend Const DLLGXFA_LOGEXEC_ChangePassword As Short = 15
	Friend Const DLLGXFA_LOGEXEC_IllegalAccessAck As Short = 16
	Friend Const DLLGXFA_LOGEXEC_AlarmAck As Short = 17
	Friend Const DLLGXFA_LOGEXEC_WriteMessage As Short = 18
	Friend Const DLLGXFA_LOGEXEC_RecordStart As Short = 19
	Friend Const DLLGXFA_LOGEXEC_RecordStop As Short = 20
	Friend Const DLLGXFA_LOGEXEC_ManualSample As Short = 21
	Friend Const DLLGXFA_LOGEXEC_MathStart As Short = 22
	Friend Const DLLGXFA_LOGEXEC_MathStop As Short = 23
	Friend Const DLLGXFA_LOGEXEC_MathReset As Short = 24
	Friend Const DLLGXFA_LOGEXEC_MathMissAck As Short = 25
	Friend Const DLLGXFA_LOGEXEC_MailStart As Short = 26
	Friend Const DLLGXFA_LOGEXEC_MailStop As Short = 27
	Friend Const DLLGXFA_LOGEXEC_ModbusManReset As Short = 28
	Friend Const DLLGXFA_LOGEXEC_SaveDispData As Short = 29
	Friend Const DLLGXFA_LOGEXEC_SaveEventData As Short = 30
	Friend Const DLLGXFA_LOGEXEC_SaveManualData As Short = 31
	Friend Const DLLGXFA_LOGEXEC_SnapShot As Short = 32
	Friend Const DLLGXFA_LOGEXEC_SetBatchNo As Short = 33
	Friend Const DLLGXFA_LOGEXEC_SetLotNo As Short = 34
	Friend Const DLLGXFA_LOGEXEC_SetBatchTextField As Short = 35
	Friend Const DLLGXFA_LOGEXEC_ExchangeDispRate As Short = 36
	Friend Const DLLGXFA_LOGEXEC_TimerReset As Short = 37
	Friend Const DLLGXFA_LOGEXEC_MatchTimerReset As Short = 38
	Friend Const DLLGXFA_LOGEXEC_WriteCommCh As Short = 39
	Friend Const DLLGXFA_LOGEXEC_WriteDOCh As Short = 40
	Friend Const DLLGXFA_LOGEXEC_WriteSWCh As Short = 41
	Friend Const DLLGXFA_LOGEXEC_SaveConf As Short = 42
	Friend Const DLLGXFA_LOGEXEC_LoadConf As Short = 43
	Friend Const DLLGXFA_LOGEXEC_GenerateKey As Short = 44
	Friend Const DLLGXFA_LOGEXEC_InstallCertification As Short = 45
	Friend Const DLLGXFA_LOGEXEC_CreateCertification As Short = 46
	Friend Const DLLGXFA_LOGEXEC_AdjustTouchPanel As Short = 47
	Friend Const DLLGXFA_LOGEXEC_Initialize As Short = 48
	Friend Const DLLGXFA_LOGEXEC_ChangeSetting As Short = 49
	Friend Const DLLGXFA_LOGEXEC_ChangeAlarmSetting As Short = 50
	Friend Const DLLGXFA_LOGEXEC_ChangeAlarmDelay As Short = 51
	''' <summary>
	''' CCMODEPNTSET and ChangeCalibPoint both equal 52, and CCVALUESET and ChangeCalibValue both
	''' equal 53, so either name of a pair matches the same logged code.
	''' </summary>
	Friend Const DLLGXFA_LOGEXEC_CCMODEPNTSET As Short = 52
	Friend Const DLLGXFA_LOGEXEC_CCVALUESET As Short = 53
	Friend Const DLLGXFA_LOGEXEC_ChangeCalibPoint As Short = 52
	Friend Const DLLGXFA_LOGEXEC_ChangeCalibValue As Short = 53
	Friend Const DLLGXFA_LOGEXEC_ChangeDirectory As Short = 54
	Friend Const DLLGXFA_LOGEXEC_ChangeMailToAddr As Short = 55
	Friend Const DLLGXFA_LOGEXEC_ChangeUserLogin As Short = 56
	Friend Const DLLGXFA_LOGEXEC_ModuleUpdate As Short = 57
	Friend Const DLLGXFA_LOGEXEC_ModuleCutting As Short = 58
	Friend Const DLLGXFA_LOGEXEC_ModuleInstall As Short = 59
	Friend Const DLLGXFA_LOGEXEC_ModuleInfo As Short = 60
	Friend Const DLLGXFA_LOGEXEC_ModuleActivate As Short = 61
	Friend Const DLLGXFA_LOGEXEC_Reconstruction As Short = 62
	Friend Const DLLGXFA_LOGEXEC_Signin As Short = 63
	Friend Const DLLGXFA_LOGEXEC_Update As Short = 64
	Friend Const DLLGXFA_LOGEXEC_ChangeMailFromAddr As Short = 65
	Friend Const DLLGXFA_LOGEXEC_ChangeTitle As Short = 66
	Friend Const DLLGXFA_LOGEXEC_LockHardwareKey As Short = 67
	Friend Const DLLGXFA_LOGEXEC_UnlockHardwareKey As Short = 68
	Friend Const DLLGXFA_LOGEXEC_BluetoothOn As Short = 69
	Friend Const DLLGXFA_LOGEXEC_BluetoothOff As Short = 70
	Friend Const DLLGXFA_LOGEXEC_ClearBTCnctList As Short = 71
	Friend Const DLLGXFA_LOGEXEC_FixedIPAddrMode As Short = 72
	Friend Const DLLGXFA_LOGEXEC_SaveManual As Short = 73
	Friend Const DLLGXFA_LOGEXEC_TimerResetR3 As Short = 74
	Friend Const DLLGXFA_LOGEXEC_MTimerResetR3 As Short = 75
	Friend Const DLLGXFA_LOGEXEC_MultiBatch As Short = 76
	Friend Const DLLGXFA_LOGEXEC_Expiration As Short = 77
	Friend Const DLLGXFA_LOGEXEC_SetSchedule As Short = 78
	Friend Const DLLGXFA_LOGEXEC_SetFactor As Short = 79
	Friend Const DLLGXFA_LOGEXEC_RefSLMP As Short = 80
	''' <summary>
	''' Public unlike its neighbours; its value 85 follows 80, with no names for the numbers in
	''' between.
	''' </summary>
	Public Const DLLGXFA_LOGEXEC_SeperateInit As Short = 85
	'Process type
	Friend Const DLLGXFA_PROCTYPE_None As Short = 0
	''' <summary>
	''' Values for the procType output of DllGXFAGetProcessType.
	''' </summary>
	Friend Const DLLGXFA_PROCTYPE_Batch As Short = 1
	Friend Const DLLGXFA_PROCTYPE_Continuous As Short = 2
	
	'Channel calibration mode
	Friend Const DLLGXFA_CALIBMODE_Off As Short = 0
	''' <summary>
	''' Values for the calibMode output of DllGXFAGetChannelCalibInfo and its Ex form; calibPointNum
	''' from the same call gives how many point indexes the calib-value readers are asked for.
	''' </summary>
	Friend Const DLLGXFA_CALIBMODE_Approximation As Short = 1
	Friend Const DLLGXFA_CALIBMODE_Bias As Short = 2
	Friend Const DLLGXFA_CALIBMODE_CorrectFactor As Short = 3
	'GUID
	Friend Const DLLGXFA_MSIZE_GUID As Integer = 16
	
	'----------------------------------dll processing --------------------------------------------
	Friend handle_Renamed As Integer
	' handle
	Friend crcStatus, gxTimeZone, scanInterval, dataNum, dstFlag, logDigit As Integer
	''' <summary>
	''' Module-level storage a caller may pass into the wrappers. The wrappers themselves never
	''' write these fields, because their parameters carry the same names and VB resolves those
	''' names to the parameters inside each function.
	''' </summary>
	Friend trigIdx As Integer
	Friend trigTimeSec As GXFATime64
	Friend trigTimeMsec As Integer
	Friend fileSerial, fileType As Integer
	Friend timeChangeFlag As Integer
	''' <summary>
	''' Kept in the split GXFAInt64 form in which GetConnectInfo returns start and end serials.
	''' </summary>
	Friend startSerial As GXFAInt64
	Friend startTimeSec As GXFATime64
	Friend startTimeMsec As Integer
	Friend startFactor As Integer
	Friend endSerial As GXFAInt64
	Friend endTimeSec As GXFATime64
	Friend endTimeMsec As Integer
	Friend endFactor As Integer
	Friend mathNum As Integer
	Friend measNum As Integer
	Friend commNum As Integer
	Friend startAction As Integer
	Friend stopAction As Integer
	Friend lotNo, batchUsedFlag, lotNoDigit As Integer
	Friend batchCommentNum As Integer
	Friend batchTimeSec As GXFATime64
	Friend batchTimeMsec As Integer
	Friend batchTextNum As Integer
	Friend dataIndex As Integer
	Friend msgNo As Integer
	Friend messageNum As Integer
	Friend msgSerial As Integer
	Friend action As Integer
	''' <summary>
	''' Declared Short, though GetImageInfo returns these as Integer. Passing them ByRef under
	''' Option Strict Off goes through an Integer temporary that is converted back, which throws
	''' OverflowException for values outside the Short range.
	''' </summary>
	Friend sizeH, format_Renamed, height_Renamed, sizeW As Short
	Friend dispRate As Integer
	
	''' <summary>
	''' Same GXFAInt64 shape as the leftDataIdx, rightDataIdx and groupID outputs of GetImageInfo
	''' and GetMessageInfo.
	''' </summary>
	Friend leftDataIdx, rightDataIdx, msgGroupID As GXFAInt64
	
	Friend actTimeSec, dataTimeSec As GXFATime64
	Friend actTimeMsec, dataTimeMsec As Integer
	Friend grpNo As Integer
	Friend groupNum As Integer
	Friend grpValidFlag As Integer
	Friend chNumInGrp As Integer
	Friend zoneMin As Integer
	Friend chIdxInFile As Integer
	Friend chShow As Integer
	Friend zoneMax As Integer
	''' <summary>
	''' Doubles matching the min and max outputs of DllGXFAGetGroupChInfo.
	''' </summary>
	Friend chMin, chMax As Double
	''' <summary>
	''' Four trip points, each a show flag, a colour and a Double value, in the order
	''' DllGXFAGetGroupChInfo returns them, from 01 to 04.
	''' </summary>
	Friend tripShow02, tripShow01, tripColor01, tripColor02 As Integer
	Friend tripValue01, tripValue02 As Double
	Friend tripShow04, tripShow03, tripColor03, tripColor04 As Integer
	Friend tripValue03, tripValue04 As Double
	Friend yAxisShow, chColor, yAxisType As Integer
	Friend deciPos As Integer
	Friend chType As Integer
	Friend dataType As Integer
	Friend scaleFmt As Integer
	Friend linearMin, linearMax As Double
	Friend logMin, logMax As Integer
	Friend num As Integer
	Friend realNum As Integer
	Friend alarmNum, imageNum As Integer
	Friend level As Integer
	Friend alarmChIdx, alarmSerial, alarmStatus As Integer
	Friend alarmType As Integer
	Friend alarmTimeSec As GXFATime64
	Friend alarmTimeMsec As Integer
	Friend signSize, size_Renamed As Integer
	''' <summary>
	''' VB names are case-insensitive, so every parameter named handle in this module hides this
	''' field; the calls always use the handle passed in.
	''' </summary>
	Friend Handle, gxcolor As Integer
	Friend name As Integer
	Friend Long_trigTimeSec As Integer
	
	''' <summary>
	''' VB array bounds run from 0 to DLLGXFA_MSIZE_GUID. A ByRef Byte parameter such as recordGuid
	''' receives the address of the element passed, so handing over element 0 lets the native write
	''' the bytes in place.
	''' </summary>
	Friend guid(DLLGXFA_MSIZE_GUID) As Byte
	Friend fileguid(DLLGXFA_MSIZE_GUID) As Byte
	
	''' <summary>
	''' Space makes each field start at its CNUM width. When one is passed as a wrapper's ByRef
	''' String, it is replaced by the text read back up to the first NUL, and that text can be
	''' shorter than the width.
	''' </summary>
	Friend modeCode As String = Space(DLLGXFA_CNUM_ModeCode)
	Friend fileHeader As String = Space(DLLGXFA_CNUM_FileHeader)
	Friend hardwareID As String = Space(DLLGXFA_CNUM_HardwareID)
	
	Friend startUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend stopUser As String = Space(DLLGXFA_CNUM_UserName)
	
	Friend batchName As String = Space(DLLGXFA_CNUM_BatchName)
	Friend batchUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend batchComment As String = Space(DLLGXFA_CNUM_BatchComment)
	Friend batchTitle As String = Space(DLLGXFA_CNUM_BatchTitle)
	Friend batchText As String = Space(DLLGXFA_CNUM_BatchText)
	
	Friend messageUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend message As String = Space(DLLGXFA_CNUM_Message)
	
	Friend groupName As String = Space(DLLGXFA_CNUM_GroupName)
	
	Friend channelName As String = Space(DLLGXFA_CNUM_ChannelName)
	Friend tagNo As String = Space(DLLGXFA_CNUM_TagNo)
	Friend tagComment As String = Space(DLLGXFA_CNUM_TagComment)
	Friend unit As String = Space(DLLGXFA_CNUM_Unit)
	''' <summary>
	''' Label fields of DLLGXFA_CNUM_DigitChLabel width that match the low and high outputs of
	''' GetChannelInfo.
	''' </summary>
	Friend low As String = Space(DLLGXFA_CNUM_DigitChLabel)
	Friend high As String = Space(DLLGXFA_CNUM_DigitChLabel)
	
	''' <summary>
	''' Upper bound 10 gives 11 elements. The Ex readers return arrays of their own and never write
	''' into these buffers.
	''' </summary>
	Friend boolData(10) As Boolean
	
	Friend shortData(10) As Short
	
	Friend longData(10) As Integer
	
	''' <summary>
	''' Integer elements, the same type DllGXFAGetStatus writes.
	''' </summary>
	Friend status(10) As Integer
	
	Friend alarm(10) As Byte
	
	Friend image(10) As Byte
	
	''' <summary>
	''' Starts at 0, the same value as the Optional default of the mltBit parameters.
	''' </summary>
	Friend mltBit As Integer = 0
	
	
	'FUNCTION DllGXFA.DLL
	Private Declare Function OpenFile Lib "DllGXFileAccess"  Alias "DllGXFAOpenFile"(ByVal path As IntPtr, ByRef handle As Integer) As Integer
	''' <summary>
	''' In the private declares, text outputs are buffer addresses passed ByVal as IntPtr, so a
	''' 64-bit process hands over the whole address; the matching wrapper allocates them with
	''' AllocBuffer and reads them back.
	''' </summary>
	Private Declare Function GetCommonInfo Lib "DllGXFileAccess" Alias "DllGXFAGetCommonInfo"(ByVal handle As Integer, ByVal modeCode As IntPtr, ByVal fileHeader As IntPtr, ByRef dataNum As Integer, ByRef scanInterval As Integer, ByRef dstFlag As Integer, ByRef gxTimeZone As Integer, ByRef logDigit As Integer, ByRef crcStatus As Integer, ByRef trigIdx As Integer, ByRef trigTimeSec As GXFATime64, ByRef trigTimeMsec As Integer) As Integer
	''' <summary>
	''' Friend, unlike the other declares that take text buffers, so code elsewhere can call it
	''' directly. In that case the caller supplies and frees a hardwareID buffer of at least
	''' DLLGXFA_CNUM_HardwareID + 1 characters itself.
	''' </summary>
	Friend Declare Function GetConnectInfo Lib "DllGXFileAccess" Alias "DllGXFAGetConnectInfo"(ByVal handle As Integer, ByRef fileSerial As Integer, ByRef fileType As Integer, ByRef recordGuid As Byte, ByRef fileGuid As Byte, ByVal hardwareID As IntPtr, ByRef timeChangeFlag As Integer, ByRef startSerial As GXFAInt64, ByRef endSerial As GXFAInt64, ByRef startTimeSec As GXFATime64, ByRef startTimeMsec As Integer, ByRef endTimeSec As GXFATime64, ByRef endTimeMsec As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer
	'GXFA960用GetConnectInfoEx
	Private Declare Function GetConnectInfoEx Lib "DllGXFileAccess" Alias "DllGXFAGetConnectInfoEx"(ByVal handle As Long, ByRef fileType As Long, ByRef fileGuid As Byte, ByRef sampleId As GXFAInt64, ByRef fileNo As GXFAInt64, ByVal hardwareID As Long, ByRef timeChangeFlag As Long, ByRef startSerial As GXFAInt64, ByRef endSerial As GXFAInt64, ByRef startTimeSec As GXFATime64, ByRef startTimeMsec As Long, ByRef endTimeSec As GXFATime64, ByRef endTimeMsec As Long, ByRef startFactor As Long, ByRef endFactor As Long) As Long
	''' <summary>
	''' Both user buffers are sized by the wrapper from DLLGXFA_CNUM_UserName.
	''' </summary>
	Private Declare Function GetUserActionInfo Lib "DllGXFileAccess" Alias "DllGXFAGetUserActionInfo"(ByVal handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As IntPtr, ByVal stopUser As IntPtr) As Integer
	Private Declare Function GetBatchInfo Lib "DllGXFileAccess" Alias "DllGXFAGetBatchInfo"(ByVal handle As Integer, ByRef usedFlag As Integer, ByVal batchName As IntPtr, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
	''' <summary>
	''' index picks one batch comment; DllGXFAGetBatchCommentNum reports a count through its num
	''' output.
	''' </summary>
	Private Declare Function GetBatchComment Lib "DllGXFileAccess" Alias "DllGXFAGetBatchComment"(ByVal handle As Integer, ByVal index As Integer, ByRef batchTimeSec As GXFATime64, ByRef batchTimeMsec As Integer, ByVal user As IntPtr, ByVal comment As IntPtr) As Integer
	Private Declare Function GetBatchText Lib "DllGXFileAccess" Alias "DllGXFAGetBatchText"(ByVal handle As Integer, ByVal index As Integer, ByVal title As IntPtr, ByVal text As IntPtr) As Integer
	''' <summary>
	''' The mltBit parameter is Optional and ByRef with default 0; DllGXFAGetMessageInfo forwards
	''' its own mltBit, so a caller's variable receives whatever the native writes there.
	''' </summary>
	Private Declare Function GetMessageInfo Lib "DllGXFileAccess" Alias "DllGXFAGetMessageInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByVal userName As IntPtr, ByVal text As IntPtr, Optional ByRef mltBit As Integer = 0) As Integer
	Private Declare Function GetGroupInfo Lib "DllGXFileAccess" Alias "DllGXFAGetGroupInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef validFlag As Integer, ByRef no As Integer, ByRef channelNum As Integer, ByVal name As IntPtr) As Integer
	Private Declare Function GetChannelInfo Lib "DllGXFileAccess" Alias "DllGXFAGetChannelInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByRef deciPos As Integer, ByRef scaleFmt As Integer, ByRef linearMin As Double, ByRef linearMax As Double, ByRef logMin As Integer, ByRef logMax As Integer, ByRef gxcolor As Integer, ByVal name As IntPtr, ByVal tagNo As IntPtr, ByVal tagComment As IntPtr, ByVal unit As IntPtr, ByVal low As IntPtr, ByVal high As IntPtr) As Integer
	''' <summary>
	''' The signSize and size outputs are byte counts that can be handed as the size argument of
	''' DllGXFAGetSignImage and DllGXFAGetImage.
	''' </summary>
	Private Declare Function GetImageInfo Lib "DllGXFileAccess" Alias "DllGXFAGetImageInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef format As Integer, ByRef height As Integer, ByRef dispRate As Integer, ByRef sizeH As Integer, ByRef sizeW As Integer, ByRef leftDataIdx As GXFAInt64, ByRef rightDataIdx As GXFAInt64, ByRef signSize As Integer, ByRef size As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByVal userName As IntPtr, Optional ByRef mltBit As Integer = 0) As Integer
	Private Declare Function GetLoginUserInfo Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByVal userName As IntPtr, ByRef accountSts As Integer, ByRef accountLevel As Integer) As Integer
	''' <summary>
	''' The native order puts accountSts and accountLevel before userID, userPW and pwdStatus. The
	''' public wrapper lists its parameters in another order and maps them by name.
	''' </summary>
	Private Declare Function GetLoginUserInfoEx Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserInfoEx"(ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByVal userName As IntPtr, ByRef accountSts As Integer, ByRef accountLevel As Integer, ByVal userID As IntPtr, ByVal userPW As IntPtr, ByRef pwdStatus As Integer) As Integer
	''' <summary>
	''' signinSts is a Short here, while the wrapper exposes an Integer.
	''' </summary>
	Private Declare Function GetSignatureInfo Lib "DllGXFileAccess" Alias "DllGXFAGetSignatureInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef signinSts As Short, ByVal userName As IntPtr, ByVal title As IntPtr, ByVal comment As IntPtr, ByRef signinTimeSec As GXFATime64, ByRef signinTimeMsec As Integer) As Integer
	Private Declare Function GetLogInfo Lib "DllGXFileAccess" Alias "DllGXFAGetLogInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef logSerial As Integer, ByRef logTimeSec As GXFATime64, ByRef logTimeMsec As Integer, ByRef factor As Integer, ByRef action As Integer, ByVal userName As IntPtr, ByRef subLogNum As Integer, Optional ByRef mltBit As Integer = 0) As Integer
	''' <summary>
	''' subIndex selects one detail line under the log entry index; GetLogInfo returns subLogNum for
	''' that entry.
	''' </summary>
	Private Declare Function GetSubLogInfo Lib "DllGXFileAccess" Alias "DllGXFAGetSubLogInfo"(ByVal handle As Integer, ByVal index As Integer, ByVal subIndex As Integer, ByVal subDetail As IntPtr) As Integer
	''' <summary>
	''' unitIndex and moduleIndex pair with DllGXFAGetUnitNum and DllGXFAGetModuleNum, which takes a
	''' unitIndex of its own.
	''' </summary>
	Private Declare Function GetModuleInfo Lib "DllGXFileAccess" Alias "DllGXFAGetModuleInfo"(ByVal handle As Integer, ByVal unitIndex As Integer, ByVal moduleIndex As Integer, ByRef unitNo As Integer, ByRef slotNo As Integer, ByRef specialNo As Integer, ByVal moduleType As IntPtr, ByVal moduleSerial As IntPtr, ByVal moduleVersion As IntPtr, ByVal moduleOption As IntPtr) As Integer
	''' <summary>
	''' handle is ByRef, so the native may write back the caller's handle variable when it closes
	''' the file.
	''' </summary>
	Friend Declare Sub DllGXFACloseFile Lib "DllGXFileAccess"(ByRef handle As Integer)
	''' <summary>
	''' The raw declares from here on have no text outputs, so callers use them without a wrapper;
	''' each returns the native status as an Integer.
	''' </summary>
	Friend Declare Function DllGXFAGetChannelNumInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef measNum As Integer, ByRef mathNum As Integer, ByRef commNum As Integer) As Integer
	Friend Declare Function DllGXFAGetBatchCommentNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetBatchTextNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	''' <summary>
	''' data is a single ByRef Boolean, so each call can only marshal one value, which is why
	''' DllGXFAGetBoolDataEx loops.
	''' </summary>
	Friend Declare Function DllGXFAGetBoolData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef data As Boolean, ByRef realNum As Integer) As Integer
	''' <summary>
	''' data is ByRef Integer although the values are shorts; given an array's first element, the
	''' native writes dataNum Integers from that address.
	''' </summary>
	Friend Declare Function DllGXFAGetShortData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer
	Friend Declare Function DllGXFAGetLongData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer
	Friend Declare Function DllGXFAGetStatus Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginStatusIdx As Integer, ByVal statusNum As Integer, ByRef status As Integer, ByRef realNum As Integer) As Integer
	Friend Declare Function DllGXFAGetMessageNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetGroupNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	''' <summary>
	''' chIdxInFile converts a group-relative channel position into the file-wide channel index that
	''' the chIdx arguments of the data readers use.
	''' </summary>
	Friend Declare Function DllGXFAGetGroupChInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal groupIdx As Integer, ByVal chIdxInGrp As Integer, ByRef chIdxInFile As Integer, ByRef show As Integer, ByRef min As Double, ByRef max As Double, ByRef zoneMin As Integer, ByRef zoneMax As Integer, ByRef tripShow01 As Integer, ByRef tripColor01 As Integer, ByRef tripValue01 As Double, ByRef tripShow02 As Integer, ByRef tripColor02 As Integer, ByRef tripValue02 As Double, ByRef tripShow03 As Integer, ByRef tripColor03 As Integer, ByRef tripValue03 As Double, ByRef tripShow04 As Integer, ByRef tripColor04 As Integer, ByRef tripValue04 As Double, ByRef chColor As Integer, ByRef yAxisShow As Integer, ByRef yAxisType As Integer) As Integer
	Friend Declare Function DllGXFAGetAlarmNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetAlarmData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginAlarmIdx As Integer, ByVal alarmNum As Integer, ByRef alarm As Byte, ByRef realNum As Integer) As Integer
	Friend Declare Function DllGXFAGetImageNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	''' <summary>
	''' data receives size bytes; pass the first element of a Byte array at least size long, using
	''' the signSize or size reported by GetImageInfo.
	''' </summary>
	Friend Declare Function DllGXFAGetSignImage Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByVal size As Integer, ByRef data As Byte) As Integer
	Friend Declare Function DllGXFAGetImage Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByVal size As Integer, ByRef data As Byte) As Integer
	Friend Declare Function DllGXFAGetLoginUserNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetSignatureNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetLogNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetProcessType Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef procType As Integer) As Integer
	Friend Declare Function DllGXFAGetChannelCalibInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByRef calibMode As Integer, ByRef calibPointNum As Integer) As Integer
	Friend Declare Function DllGXFAGetChannelCalibValue Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal calibPtIdx As Integer, ByRef inputCalibValue As Integer, ByRef outputCalibValue As Integer) As Integer
	''' <summary>
	''' Both time arrays are passed by their first element, so each must hold at least dataNum
	''' entries; validDataNum reports how many were filled.
	''' </summary>
	Friend Declare Function DllGXFAGetTime Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal startDataIdx As Integer, ByVal dataNum As Integer, ByRef dataTimeSecArray As GXFATime64, ByRef dataTimeMsecArray As Integer, ByRef validDataNum As Integer) As Integer
	''' <summary>
	''' tagNo and tagComment buffers are sized by the wrapper from DLLGXFA_CNUM_LoopTagNo and
	''' DLLGXFA_CNUM_LoopTagComment.
	''' </summary>
	Private Declare Function GetCtrlInfo Lib "DllGXFileAccess" Alias "DllGXFAGetCtrlInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef loopNo As Integer, ByVal tagNo As IntPtr, ByVal tagComment As IntPtr) As Integer
	Private Declare Function GetProgramPatternInfo Lib "DllGXFileAccess" Alias "DllGXFAGetProgramPatternInfo"(ByVal handle As Integer, ByVal index As Integer, ByRef patternNo As Integer, ByVal patternName As IntPtr) As Integer
	'GXFA960追加
	Friend Declare Function DllGXFAGetChannelCalibInfoEx Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByRef calibMode As Integer, ByRef decimalPos As Integer, ByRef calibPointNum As Integer) As Integer
	Friend Declare Function DllGXFAGetChannelCalibValueEx Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal calibPtIdx As Integer, ByRef inputCalibValue As Integer, ByRef outputCalibValue As Integer, ByRef tcCalibValue As Integer, ByRef instrumentCalibValue As Integer) As Integer
	
	''' <summary>
	''' The trailing mltBit is Optional, like on the message, image and log readers.
	''' </summary>
	Friend Declare Function DllGXFAGetAlarmInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef serial As Integer, ByRef chIdx As Integer, ByRef status As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef dataIndex As Integer, ByRef alarmTimeSec As GXFATime64, ByRef alarmTimeMsec As Integer, Optional ByRef mltBit As Integer = 0) As Integer
	Friend Declare Function DllGXFAGetUnitNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetModuleNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal unitIndex As Integer, ByRef num As Integer) As Integer
	''' <summary>
	''' Returns the file GUID bytes together with split sample ID and file number values, without
	''' the rest of the connect information.
	''' </summary>
	Friend Declare Function DllGXFAGetRecordInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef fileGuid As Byte, ByRef sampleId As GXFAInt64, ByRef fileNo As GXFAInt64) As Integer
	Friend Declare Function DllGXFAGetCtrlAlarmNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	''' <summary>
	''' Control-alarm readers; their level and alarmType outputs use the ALMLEVEL and CTRLALMTYPE
	''' codes.
	''' </summary>
	Friend Declare Function DllGXFAGetCtrlAlarmInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef status As Integer, ByRef loopNo As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef alarmTimeSec As GXFATime64, ByRef alarmTimeMsec As Integer) As Integer
	Friend Declare Function DllGXFAGetCtrlLogNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetCtrlLogInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef status As Integer, ByRef patternNo As Integer, ByRef loopNo As Integer, ByRef pidNo As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer) As Integer
	Friend Declare Function DllGXFAGetCtrlInfoNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllGXFAGetProgramPatternNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer
	
	''' <summary>
	''' Private to the module. DllGXFAOpenFile sets it and AllocBuffer reads it; it is Nothing until
	''' the first open, and closing a file does not reset it.
	''' </summary>
	Dim dy_Filename As String
	
	''' <summary>
	''' Allocates an unmanaged UTF-16 buffer for one text output and returns its address; the caller
	''' frees it with FreeHGlobal. The buffer starts with the last opened path, padded with NULs to
	''' at least charNum + 1 characters. For example, an 8-character path with charNum 24 is padded
	''' to 25 characters plus the terminator, 52 bytes; a 30-character path is padded to 31.
	''' </summary>
	Private Function AllocBuffer(ByVal charNum As Integer) As IntPtr
		' The If operator turns Nothing into an empty string, so PadRight works before any file
		' has been opened.
		Dim text As String = If(dy_Filename, String.Empty)
		' Math.Max keeps the padded length above the prefilled text, so a path longer than the
		' field never truncates and the last character is always a NUL.
		Return System.Runtime.InteropServices.Marshal.StringToHGlobalUni(text.PadRight(Math.Max(charNum + 1, text.Length + 1), ChrW(0)))
	End Function
	
	''' <summary>
	''' Marshals the path into unmanaged memory, opens the file through the native, and returns its
	''' status together with the handle written into the caller's variable.
	''' </summary>
	Friend Function DllGXFAOpenFile(ByVal path As String, ByRef handle As Integer) As Integer
		' Stored before the call, so the path is kept even when the native reports a failed open.
		dy_Filename = path
		' StringToHGlobalAuto uses the platform's default character set, while the text buffers
		' elsewhere in the module are always Unicode.
		Dim pPath As IntPtr = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(dy_Filename)
		Dim ret As Integer = OpenFile(pPath, handle)
		' Freed right after the native returns, so the path memory lives only for the duration of
		' that call.
		System.Runtime.InteropServices.Marshal.FreeHGlobal(pPath)
		Return ret
	End Function
	
	''' <summary>
	''' Wraps GetCommonInfo: the two text outputs go through AllocBuffer buffers and the numeric and
	''' time outputs pass straight through ByRef to the caller's variables.
	''' </summary>
	Friend Function DllGXFAGetCommonInfo(ByVal handle As Integer, ByRef modeCode As String, ByRef fileHeader As String, ByRef dataNum As Integer, ByRef scanInterval As Integer, ByRef dstFlag As Integer, ByRef gxTimeZone As Integer, ByRef logDigit As Integer, ByRef crcStatus As Integer, ByRef trigIdx As Integer, ByRef trigTimeSec As GXFATime64, ByRef trigTimeMsec As Integer) As Integer
		Dim mCode As IntPtr = AllocBuffer(DLLGXFA_CNUM_ModeCode)
		Dim fHeader As IntPtr = AllocBuffer(DLLGXFA_CNUM_FileHeader)
		Dim ret As Integer = GetCommonInfo(handle, mCode, fHeader, dataNum, scanInterval, dstFlag, gxTimeZone, logDigit, crcStatus, trigIdx, trigTimeSec, trigTimeMsec)
		' PtrToStringUni reads up to the first NUL. Text shorter than the field drops the padding,
		' and text that fills the whole field still stops at the extra character AllocBuffer
		' reserved.
		modeCode = System.Runtime.InteropServices.Marshal.PtrToStringUni(mCode)
		fileHeader = System.Runtime.InteropServices.Marshal.PtrToStringUni(fHeader)
		' Both buffers are freed only after both strings have been copied out, because
		' PtrToStringUni reads from them.
		System.Runtime.InteropServices.Marshal.FreeHGlobal(mCode)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(fHeader)
		Return ret
	End Function
	
    ''' <summary>
    ''' Only hardwareID needs a buffer. The GUID Byte parameters are ByRef on both sides, so the
    ''' element the caller passes reaches the native by address.
    ''' </summary>
    Friend Function DllGXFAGetConnectInfo(ByVal handle As Integer, ByRef fileSerial As Integer, ByRef fileType As Integer, ByRef recordGuid As Byte, ByRef datafileGuid As Byte, ByRef hardwareID As String, ByRef timeChangeFlag As Integer, ByRef startSerial As GXFAInt64, ByRef endSerial As GXFAInt64, ByRef startTimeSec As GXFATime64, ByRef startTimeMsec As Integer, ByRef endTimeSec As GXFATime64, ByRef endTimeMsec As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer
        Dim hwID As IntPtr = AllocBuffer(DLLGXFA_CNUM_HardwareID)
		Dim ret As Integer = GetConnectInfo(handle, fileSerial, fileType, recordGuid, datafileGuid, hwID, timeChangeFlag, startSerial, endSerial, startTimeSec, startTimeMsec, endTimeSec, endTimeMsec, startFactor, endFactor)
        hardwareID = System.Runtime.InteropServices.Marshal.PtrToStringUni(hwID)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(hwID)
        Return ret
	End Function
	
	''' <summary>
	''' Allocates two user-name buffers of the same width, and copies both back before freeing
	''' either.
	''' </summary>
	Friend Function DllGXFAGetUserActionInfo(ByVal handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByRef startUser As String, ByRef stopUser As String) As Integer
		Dim strUser As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim stpUser As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim ret As Integer = GetUserActionInfo(handle, startAction, stopAction, strUser, stpUser)
		startUser = System.Runtime.InteropServices.Marshal.PtrToStringUni(strUser)
		stopUser = System.Runtime.InteropServices.Marshal.PtrToStringUni(stpUser)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(strUser)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(stpUser)
		Return ret
	End Function
	
	''' <summary>
	''' One batch-name buffer; usedFlag, lotNo and lotNoDigit pass through unchanged.
	''' </summary>
	Friend Function DllGXFAGetBatchInfo(ByVal handle As Integer, ByRef usedFlag As Integer, ByRef batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
		Dim batchNm As IntPtr = AllocBuffer(DLLGXFA_CNUM_BatchName)
		Dim ret As Integer = GetBatchInfo(handle, usedFlag, batchNm, lotNo, lotNoDigit)
		batchName = System.Runtime.InteropServices.Marshal.PtrToStringUni(batchNm)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(batchNm)
		Return ret
	End Function
	
	''' <summary>
	''' index goes to the native unchanged; the user and comment buffers are sized separately from
	''' UserName and BatchComment.
	''' </summary>
	Friend Function DllGXFAGetBatchComment(ByVal handle As Integer, ByVal index As Integer, ByRef batchTimeSec As GXFATime64, ByRef batchTimeMsec As Integer, ByRef user As String, ByRef comment As String) As Integer
		Dim bUser As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim bComment As IntPtr = AllocBuffer(DLLGXFA_CNUM_BatchComment)
		Dim ret As Integer = GetBatchComment(handle, index, batchTimeSec, batchTimeMsec, bUser, bComment)
		user = System.Runtime.InteropServices.Marshal.PtrToStringUni(bUser)
		comment = System.Runtime.InteropServices.Marshal.PtrToStringUni(bComment)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(bUser)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(bComment)
		Return ret
	End Function
	
	''' <summary>
	''' Title and text buffers come from different widths, 24 and 72 characters.
	''' </summary>
	Friend Function DllGXFAGetBatchText(ByVal handle As Integer, ByVal index As Integer, ByRef title As String, ByRef text As String) As Integer
		Dim bTitle As IntPtr = AllocBuffer(DLLGXFA_CNUM_BatchTitle)
		Dim bText As IntPtr = AllocBuffer(DLLGXFA_CNUM_BatchText)
		Dim ret As Integer = GetBatchText(handle, index, bTitle, bText)
		title = System.Runtime.InteropServices.Marshal.PtrToStringUni(bTitle)
		text = System.Runtime.InteropServices.Marshal.PtrToStringUni(bText)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(bTitle)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(bText)
		Return ret
	End Function
	
	''' <summary>
	''' The user and message buffers are allocated, filled by the native and read back; groupID,
	''' both time pairs and mltBit pass through ByRef.
	''' </summary>
	Friend Function DllGXFAGetMessageInfo(ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByRef userName As String, ByRef text As String, Optional ByRef mltBit As Integer = 0) As Integer
		Dim uName As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim uText As IntPtr = AllocBuffer(DLLGXFA_CNUM_Message)
		Dim ret As Integer = GetMessageInfo(handle, index, no, serial, dataIndex, action, groupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, uName, uText, mltBit)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(uName)
		text = System.Runtime.InteropServices.Marshal.PtrToStringUni(uText)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uText)
		Return ret
	End Function
	
	''' <summary>
	''' The group name comes back through one buffer; validFlag, no and channelNum pass through.
	''' </summary>
	Friend Function DllGXFAGetGroupInfo(ByVal handle As Integer, ByVal index As Integer, ByRef validFlag As Integer, ByRef no As Integer, ByRef channelNum As Integer, ByRef name As String) As Integer
		Dim gName As IntPtr = AllocBuffer(DLLGXFA_CNUM_GroupName)
		Dim ret As Integer = GetGroupInfo(handle, index, validFlag, no, channelNum, gName)
		name = System.Runtime.InteropServices.Marshal.PtrToStringUni(gName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(gName)
		Return ret
	End Function
	
	''' <summary>
	''' Six text outputs, each with its own buffer; low and high share the DigitChLabel width of 16.
	''' </summary>
	Friend Function DllGXFAGetChannelInfo(ByVal handle As Integer, ByVal index As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByRef deciPos As Integer, ByRef scaleFmt As Integer, ByRef linearMin As Double, ByRef linearMax As Double, ByRef logMin As Integer, ByRef logMax As Integer, ByRef gxcolor As Integer, ByRef name As String, ByRef tagNo As String, ByRef tagComment As String, ByRef unit As String, ByRef low As String, ByRef high As String) As Integer
		Dim n As IntPtr = AllocBuffer(DLLGXFA_CNUM_ChannelName)
		Dim tNo As IntPtr = AllocBuffer(DLLGXFA_CNUM_TagNo)
		Dim tCmt As IntPtr = AllocBuffer(DLLGXFA_CNUM_TagComment)
		Dim u As IntPtr = AllocBuffer(DLLGXFA_CNUM_Unit)
		Dim l As IntPtr = AllocBuffer(DLLGXFA_CNUM_DigitChLabel)
		Dim h As IntPtr = AllocBuffer(DLLGXFA_CNUM_DigitChLabel)
		' The buffers go to the native in the order name, tagNo, tagComment, unit, low, high, the
		' same order in which they are read back below.
		Dim ret As Integer = GetChannelInfo(handle, index, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, gxcolor, n, tNo, tCmt, u, l, h)
		name = System.Runtime.InteropServices.Marshal.PtrToStringUni(n)
		tagNo = System.Runtime.InteropServices.Marshal.PtrToStringUni(tNo)
		tagComment = System.Runtime.InteropServices.Marshal.PtrToStringUni(tCmt)
		unit = System.Runtime.InteropServices.Marshal.PtrToStringUni(u)
		low = System.Runtime.InteropServices.Marshal.PtrToStringUni(l)
		high = System.Runtime.InteropServices.Marshal.PtrToStringUni(h)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(n)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(tNo)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(tCmt)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(u)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(l)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(h)
		Return ret
	End Function
	
	''' <summary>
	''' Only userName needs a buffer. format, height, sizeH and sizeW are Integer here, so the Short
	''' module fields of those names convert on the way in and out.
	''' </summary>
	Friend Function DllGXFAGetImageInfo(ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef format As Integer, ByRef height As Integer, ByRef dispRate As Integer, ByRef sizeH As Integer, ByRef sizeW As Integer, ByRef leftDataIdx As GXFAInt64, ByRef rightDataIdx As GXFAInt64, ByRef signSize As Integer, ByRef size As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByRef userName As String, Optional ByRef mltBit As Integer = 0) As Integer
		Dim uName As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim ret As Integer = GetImageInfo(handle, index, no, serial, dataIndex, action, format, height, dispRate, sizeH, sizeW, leftDataIdx, rightDataIdx, signSize, size, groupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, uName, mltBit)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(uName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uName)
		Return ret
	End Function
	
	''' <summary>
	''' One user-name buffer; loginMode, signinAuth, accountSts and accountLevel pass through.
	''' </summary>
	Friend Function DllGXFAGetLoginUserInfo(ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByRef userName As String, ByRef accountSts As Integer, ByRef accountLevel As Integer) As Integer
		Dim uName As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim ret As Integer = GetLoginUserInfo(handle, index, loginMode, signinAuth, uName, accountSts, accountLevel)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(uName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uName)
		Return ret
	End Function
	
	''' <summary>
	''' Public, and its parameter order differs from the native's; the call below maps each argument
	''' to the native position.
	''' </summary>
	Public Function DllGXFAGetLoginUserInfoEx(ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByRef userName As String, ByRef userID As String, ByRef userPW As String, ByRef pwdStatus As Integer, ByRef accountSts As Integer, ByRef accountLevel As Integer) As Integer
		Dim uName As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim uID As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserId)
		Dim uPW As IntPtr = AllocBuffer(DLLGXFA_CNUM_Password)
		' The native takes accountSts and accountLevel before the ID and password buffers and
		' pwdStatus last.
		Dim ret As Integer = GetLoginUserInfoEx(handle, index, loginMode, signinAuth, uName, accountSts, accountLevel, uID, uPW, pwdStatus)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(uName)
		userID = System.Runtime.InteropServices.Marshal.PtrToStringUni(uID)
		userPW = System.Runtime.InteropServices.Marshal.PtrToStringUni(uPW)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uID)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uPW)
		Return ret
	End Function
	
	
	''' <summary>
	''' signinSts is Integer here but Short in the declare, so VB copies it through a Short
	''' temporary and back, which overflows for values outside the Short range.
	''' </summary>
	Friend Function DllGXFAGetSignatureInfo(ByVal handle As Integer, ByVal index As Integer, ByRef signinSts As Integer, ByRef userName As String, ByRef titel As String, ByRef comment As String, ByRef signinTimeSec As GXFATime64, ByRef signinTimeMsec As Integer) As Integer
		Dim uName As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim tt As IntPtr = AllocBuffer(DLLGXFA_CNUM_SigninTitle)
		Dim cmt As IntPtr = AllocBuffer(DLLGXFA_CNUM_SigninComment)
        Dim ret As Integer = GetSignatureInfo(handle, index, signinSts, uName, tt, cmt, signinTimeSec, signinTimeMsec)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(uName)
		titel = System.Runtime.InteropServices.Marshal.PtrToStringUni(tt)
		comment = System.Runtime.InteropServices.Marshal.PtrToStringUni(cmt)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(tt)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(cmt)
		Return ret
	End Function
	
	''' <summary>
	''' One user-name buffer; subLogNum gives how many subIndex values DllGXFAGetSubLogInfo can be
	''' asked for on this entry.
	''' </summary>
	Friend Function DllGXFAGetLogInfo(ByVal handle As Integer, ByVal index As Integer, ByRef logSerial As Integer, ByRef logTimeSec As GXFATime64, ByRef logTimeMsec As Integer, ByRef factor As Integer, ByRef action As Integer, ByRef userName As String, ByRef subLogNum As Integer, Optional ByRef mltBit As Integer = 0) As Integer
		Dim uName As IntPtr = AllocBuffer(DLLGXFA_CNUM_UserName)
		Dim ret As Integer = GetLogInfo(handle, index, logSerial, logTimeSec, logTimeMsec, factor, action, uName, subLogNum, mltBit)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(uName)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(uName)
		Return ret
	End Function
	
	''' <summary>
	''' The detail buffer is DLLGXFA_CNUM_SubLogDetail (256) characters plus the reserved NUL.
	''' </summary>
	Friend Function DllGXFAGetSubLogInfo(ByVal handle As Integer, ByVal index As Integer, ByVal subIndex As Integer, ByRef subDetail As String) As Integer
		Dim sDetail As IntPtr = AllocBuffer(DLLGXFA_CNUM_SubLogDetail)
		Dim ret As Integer = GetSubLogInfo(handle, index, subIndex, sDetail)
		subDetail = System.Runtime.InteropServices.Marshal.PtrToStringUni(sDetail)
		System.Runtime.InteropServices.Marshal.FreeHGlobal(sDetail)
		Return ret
	End Function
	
    ''' <summary>
    ''' Takes and returns Long while the native uses Integer. Under Option Strict Off the ByVal
    ''' arguments narrow on the call and the ByRef ones go through Integer temporaries, so any value
    ''' outside the Integer range throws OverflowException.
    ''' </summary>
    Public Function DllGXFAGetModuleInfo(ByVal handle As Long, ByVal unitIndex As Long, ByVal moduleIndex As Long, ByRef unitNo As Long, ByRef slotNo As Long, ByRef specialNo As Long, ByRef moduleType As String, ByRef moduleSerial As String, ByRef moduleVersion As String, ByRef moduleOption As String) As Long
        Dim mType As IntPtr = AllocBuffer(DLLGXFA_CNUM_ModuleType)
        Dim mSerial As IntPtr = AllocBuffer(DLLGXFA_CNUM_ModuleSerial)
        Dim mVersion As IntPtr = AllocBuffer(DLLGXFA_CNUM_ModuleVersion)
        Dim mOption As IntPtr = AllocBuffer(DLLGXFA_CNUM_ModuleOption)

        ' The native's Integer status widens to Long without loss.
        Dim ret As Long = GetModuleInfo(handle, unitIndex, moduleIndex, unitNo, slotNo, specialNo, mType, mSerial, mVersion, mOption)
        moduleType = System.Runtime.InteropServices.Marshal.PtrToStringUni(mType)
        moduleSerial = System.Runtime.InteropServices.Marshal.PtrToStringUni(mSerial)
        moduleVersion = System.Runtime.InteropServices.Marshal.PtrToStringUni(mVersion)
        moduleOption = System.Runtime.InteropServices.Marshal.PtrToStringUni(mOption)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(mType)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(mSerial)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(mVersion)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(mOption)
        Return ret
    End Function

    ''' <summary>
    ''' handle and index narrow from Long to Integer on the call, and the returned Integer status
    ''' widens to Long.
    ''' </summary>
    Public Function DllGXFAGetCtrlInfo(ByVal handle As Long, ByVal index As Long, ByRef loopNo As Integer, ByRef tagNo As String, ByRef tagComment As String) As Long
        Dim tNo As IntPtr = AllocBuffer(DLLGXFA_CNUM_LoopTagNo)
        Dim tCmt As IntPtr = AllocBuffer(DLLGXFA_CNUM_LoopTagComment)
        Dim ret As Long = GetCtrlInfo(handle, index, loopNo, tNo, tCmt)
        tagNo = System.Runtime.InteropServices.Marshal.PtrToStringUni(tNo)
        tagComment = System.Runtime.InteropServices.Marshal.PtrToStringUni(tCmt)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(tNo)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(tCmt)
        Return ret
    End Function

    ''' <summary>
    ''' The pattern name buffer is DLLGXFA_CNUM_ProgPatternName (64) characters plus the reserved
    ''' NUL.
    ''' </summary>
    Public Function DllGXFAGetProgramPatternInfo(ByVal handle As Long, ByVal index As Long, ByRef patternNo As Integer, ByRef patternName As String) As Long
        Dim pName As IntPtr = AllocBuffer(DLLGXFA_CNUM_ProgPatternName)
        Dim ret As Long = GetProgramPatternInfo(handle, index, patternNo, pName)
        patternName = System.Runtime.InteropServices.Marshal.PtrToStringUni(pName)
        System.Runtime.InteropServices.Marshal.FreeHGlobal(pName)
        Return ret
    End Function

    ''' <summary>
    ''' The Ex readers return num samples of channel chIdx from sample beginIdx on. The natives
    ''' count values: one per sample in event files (bOneValuePerSample), a min and a max per sample
    ''' in display files, where the array then holds 2 * num values, sample j's min at 2 * j and its
    ''' max at 2 * j + 1. realNum gets the number of samples read.
    ''' </summary>
    Friend Function DllGXFAGetBoolDataEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef realNum As Integer, ByVal bOneValuePerSample As Boolean) As Array
        ' n is the number of values stored per sample: 1 for one value per sample, 2 for a min/max
        ' pair.
        Dim n As Integer = If(bOneValuePerSample, 1, 2)
        ' Math.Max keeps at least one element, so the array exists even when num is 0; in that
        ' case the loop does not run and realNum stays 0.
        Dim data(Math.Max(num * n, 1) - 1) As Boolean
        Dim iRead As Integer
        ' Reset first because the loop adds to it.
        realNum = 0
        ' A Boolean is not blittable, so the marshaller copies one value each way: one call a value.
        For k As Integer = 0 To num * n - 1
            ' Value index beginIdx * n + k. For a display file with beginIdx 5 and num 3, the
            ' calls read values 10 to 15, which are the min and max of samples 5, 6 and 7.
            DllGXFAGetBoolData(handle, chIdx, beginIdx * n + k, 1, data(k), iRead)
            ' Sums the count each call reports; the native status of each call is not kept.
            realNum += iRead
        Next
        ' Integer division turns values back into samples: 6 values read give 3; an odd total such
        ' as 5 gives 2.
        realNum \= n
        Return data
    End Function

    Friend Function DllGXFAGetShortDataEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef realNum As Integer, ByVal bOneValuePerSample As Boolean) As Array
        ' Same value-count scaling as the Bool reader, but the values come back in a single native
        ' call.
        Dim n As Integer = If(bOneValuePerSample, 1, 2)
        ' The declare takes Integer elements, so short values arrive widened.
        Dim data(Math.Max(num * n, 1) - 1) As Integer
        ' Passing data(0) ByRef hands the native the address of the array's first Integer, so it
        ' fills num * n consecutive elements, exactly the array's length when num is above 0.
        DllGXFAGetShortData(handle, chIdx, beginIdx * n, num * n, data(0), realNum)
        ' The native counts values, so dividing by n gives samples; 7 values in pair mode floor to
        ' 3.
        realNum \= n
        Return data
    End Function

    Friend Function DllGXFAGetLongDataEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef realNum As Integer, ByVal bOneValuePerSample As Boolean) As Array
        Dim n As Integer = If(bOneValuePerSample, 1, 2)
        Dim data(Math.Max(num * n, 1) - 1) As Integer
        ' Same single-call fill as the Short reader, with Integer elements of the native's own
        ' width.
        DllGXFAGetLongData(handle, chIdx, beginIdx * n, num * n, data(0), realNum)
        realNum \= n
        Return data
    End Function

    ''' <summary>
    ''' Alarm bits and data status come one per sample in both kinds of file; bOneValuePerSample
    ''' only keeps the shape of the value readers.
    ''' </summary>
    Friend Function DllGXFAGetAlarmDataEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef realNum As Integer, ByVal bOneValuePerSample As Boolean) As Array
        ' Sized and indexed in samples, not scaled by n, because alarm bits come one per sample.
        Dim data(Math.Max(num, 1) - 1) As Byte
        ' data(0) ByRef gives the native the address of the first Byte so it writes num alarm
        ' bytes in place; the native status is not kept.
        DllGXFAGetAlarmData(handle, chIdx, beginIdx, num, data(0), realNum)
        Return data
    End Function

    Friend Function DllGXFAGetStatusEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef realNum As Integer, ByVal bOneValuePerSample As Boolean) As Array
        ' One Integer per sample, holding DATASTS codes; the array has at least one element when
        ' num is 0.
        Dim data(Math.Max(num, 1) - 1) As Integer
        ' As in the alarm reader, beginIdx and num go through unscaled and realNum is left as the
        ' native reports it.
        DllGXFAGetStatus(handle, chIdx, beginIdx, num, data(0), realNum)
        Return data
    End Function
End Module
