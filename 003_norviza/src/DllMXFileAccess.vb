''' <summary>
''' Reads MX data files through the native DllMXFileAccess library and turns their header, group,
''' channel, alarm, mark and measurement data into strings, arrays and lists for reports and a list
''' box. The reading methods share one pattern: a handle of 0 makes the method open the file itself,
''' then call the Declare functions, copy the results out, and close the file only if it opened it.
''' The Declare functions write into module-level fields and fixed-length string buffers, which act
''' as shared scratch state. A later call overwrites what an earlier one read, and some methods rely
''' on what another left behind: MXGetMeasData uses unitNo and fifoNo from the last channel-info
''' call and lAlarmPerCh from MXGetInfo, and MXGetAlarmInfo uses chIndex. The reading methods catch
''' exceptions and log them with Err.Erl through clsLog, and their ByRef outputs keep whatever was
''' filled before the failure.
''' </summary>
Module DllMXFileAccess

#Region "   'some constants from Dll"

    'File status
    Friend Const DllMX_FRet_InvalidArg As Short = -1
    ''' <summary>
    ''' Return codes of the native functions, where 0 means success. Some readers keep a result in
    ''' lStep, ret or returnValue, and others discard it.
    ''' </summary>
    Friend Const DllMX_FRet_NoError As Short = 0
    Friend Const DllMX_FRet_openError As Short = 1 'file open error
    Friend Const DllMX_FRet_readError As Short = 2        ' file read error
    Friend Const DllMX_FRet_NotReady As Short = 3     ' read not ready
    Friend Const DllMX_FRet_NotMXFile As Short = 4        ' file is not MX file
    Friend Const DllMX_FRet_writeError As Short = 5 'not used
    Friend Const DllMX_FRet_IsTheLatest As Short = 6 'not used
    Friend Const DllMX_FRet_MemoryError As Short = 7 'memory allocation error
    Friend Const DllMX_FRet_DataNumZero As Short = 8 'not used
    Friend Const DllMX_FRet_WriteProtectErr As Short = 9 'not used
    Friend Const DllMX_FRet_DiskFullErr As Short = 10 'not used
    Friend Const DllMX_FRet_AccessDeniedErr As Short = 11 'not used
    Friend Const DllMX_FRet_BadPathErr As Short = 12 'not used
    Friend Const DllMX_FRet_VersionDiff As Short = 13 'not used
    Friend Const DllMX_FRet_FileTypeDiff As Short = 14 'mxr and mxd  is different
    Friend Const DllMX_FRet_SyncFileExist As Short = 15 'not used
    Friend Const DllMX_FRet_InvalidFile As Short = 16 'not used
    Friend Const DllMX_FRet_SameNameFileExist As Short = 17 ' output file exists (partial wrinting, stoped dispatching)
    Friend Const DllMX_FRet_ExcLimit As Short = 18 'exception limit over
    Friend Const DllMX_FRet_ConvertErr As Short = 19
    Friend Const DllMX_FRet_CvtChNumZero As Short = 20 'not used
    Friend Const DllMX_FRet_CombFileExist As Short = 21 'not used
    Friend Const DllMX_FRet_OldFileExist As Short = 22 'not used
    ''' <summary>
    ''' Buffer lengths in characters for native string outputs. The FixedLengthString fields below
    ''' match them: tagNo 16, tagComment 32, Unit 8, serialNoStr 10, markString 16 and groupName 32.
    ''' GUID and refGUID are byte arrays built from DllMX_GUID_BUF_NUM.
    ''' </summary>
    Friend Const DllMX_TAGNO_BUF_NUM As Short = 16
    Friend Const DllMX_TAGCOMMENT_BUF_NUM As Short = 32       'CAUTION: Data length
    Friend Const DllMX_UNIT_BUF_NUM As Short = 8
    Friend Const DllMX_SERIAL_BUF_NUM As Short = 10
    Friend Const DllMX_MARK_BUF_NUM As Short = 16
    Friend Const DllMX_GUID_BUF_NUM As Short = 16
    Friend Const DllMX_GROUPNAME_BUF_NUM As Short = 32        'Attention: Data length
    ''' <summary>
    ''' File type codes from the header. MXGetInfo maps DllMX_MXFILETYPE_Data to "DATA" and any
    ''' other value to "UNKNOWN".
    ''' </summary>
    Friend Const DllMX_MXFILETYPE_None As Short = 0        '* none *
    Friend Const DllMX_MXFILETYPE_Data As Short = 1        '* Data file *
    ''' <summary>
    ''' File status codes, which MXGetInfo shows as Normal, Recovered and Loss. Any other value is
    ''' shown between dashes.
    ''' </summary>
    Friend Const DllMX_MXFILESTS_None As Short = 0        '* none *
    Friend Const DllMX_MXFILESTS_Recover As Short = 1        '* recovered *
    Friend Const DllMX_MXFILESTS_Loss As Short = 2        '* partial *
    ''' <summary>
    ''' Post-processing codes, which MXGetInfo shows as None, Synchronized and Combined.
    ''' </summary>
    Friend Const DllMX_MXFILEPOST_None As Short = 0        '* none *
    Friend Const DllMX_MXFILEPOST_Sync As Short = 1        '* synchronized *
    Friend Const DllMX_MXFILEPOST_Comb As Short = 2        '* combined *
    ''' <summary>
    ''' Creator codes. MXGetInfo and MXGetFileElements turn each one into display text with the same
    ''' table.
    ''' </summary>
    Friend Const DllMX_MXFCREATOR_None As Short = 0        '* unknown *
    Friend Const DllMX_MXFCREATOR_MX As Short = 1        '* MV100/MV200/EX100  *
    Friend Const DllMX_MXFCREATOR_STDLogger As Short = 2        '* MX/AMO Standard Logger *
    Friend Const DllMX_MXFCREATOR_EXTLogger As Short = 3        '* MX/AMO Extended Logger  *
    Friend Const DllMX_MXFCREATOR_Composer As Short = 4        '* File Composer *
    Friend Const DllMX_MXFCREATOR_Viewer As Short = 5        '* Data File Viewer  *
    Friend Const DllMX_MXFCREATOR_MW As Short = 6        '* MW100  *
    Friend Const DllMX_MXFCREATOR_Etc As Short = -1        '* etc... *
    ''' <summary>
    ''' Start reason codes. MXGetInfo shows 1 as "first start" and 2 as "Continue".
    ''' </summary>
    Friend Const DllMX_MXFREASONSTART_None As Short = 0        '* none *
    Friend Const DllMX_MXFREASONSTART_Point As Short = 1        '* point *
    Friend Const DllMX_MXFREASONSTART_Continue As Short = 2        ' continuation *
    ''' <summary>
    ''' Stop reasons are powers of two, but MXGetInfo matches them with Select Case on the exact
    ''' value. A header value of 6 (Continue and Incomplete together) is therefore shown as "-6-".
    ''' </summary>
    Friend Const DllMX_MXFREASONSTOP_None As Short = 0           '* none *
    Friend Const DllMX_MXFREASONSTOP_Point As Short = 1           ' point *
    Friend Const DllMX_MXFREASONSTOP_Continue As Short = 2           ' continuation *
    Friend Const DllMX_MXFREASONSTOP_Incomplete As Short = 4           ' incomplete *
    Friend Const DllMX_MXFREASONSTOP_Error As Short = 8           ' measurement error *
    Friend Const DllMX_MXMARK_None As Short = 0        ' none 
    ''' <summary>
    ''' Mark attribute bits. The low nibble (TypeMask &amp;HF) holds the tag kind 1 to 4, and
    ''' &amp;HF00 (CreatorMask) holds the creator area, with Math, Monitor, Viewer, Unit and Etc as
    ''' values in it. &amp;H80 and &amp;H8000 are single flags.
    ''' </summary>
    Friend Const DllMX_MXMARK_TypeMask As Short = &HF   'attribute with GUI
    Friend Const DllMX_MXMARK_CreatorMask As Short = &HF00
    Friend Const DllMX_MXMARK_Left As Short = 1        ' left tag 
    Friend Const DllMX_MXMARK_Right As Short = 2        ' right tag 
    Friend Const DllMX_MXMARK_Center As Short = 3        ' center tag 
    Friend Const DllMX_MXMARK_Flag As Short = 4        ' point flag 
    Friend Const DllMX_MXMARK_DispTime As Short = &H80
    Friend Const DllMX_MXMARK_Math As Short = &H100        ' data of math calculation 
    Friend Const DllMX_MXMARK_Monitor As Short = &H200        ' monitor related 
    Friend Const DllMX_MXMARK_Viewer As Short = &H300        ' viewer related 
    Friend Const DllMX_MXMARK_Unit As Short = &HE00        ' unit related 
    Friend Const DllMX_MXMARK_Etc As Short = &HF00        ' etc 
    ''' <summary>
    ''' &amp;H8000S is the Short literal with the sign bit set, which is -32768. Without the S
    ''' suffix, &amp;H8000 would be the Integer 32768 and could not be a Short constant.
    ''' </summary>
    Friend Const DllMX_MXMARK_Trigger As Short = &H8000S
    ''' <summary>
    ''' Channel type codes. The low byte (SizeMask) is the element size in bytes, &amp;H100 marks
    ''' floating point and &amp;H200 marks unsigned. So Float 260 is &amp;H104, a 4-byte float, and
    ''' UShort 514 is &amp;H202.
    ''' </summary>
    Friend Const DllMX_MXCHTYPE_None As Short = 0
    Friend Const DllMX_MXCHTYPE_Short As Short = 2 'invalid
    Friend Const DllMX_MXCHTYPE_UShort As Short = 514  'invalid
    Friend Const DllMX_MXCHTYPE_Long As Short = 4  'invalid
    Friend Const DllMX_MXCHTYPE_ULong As Short = 516  'invalid
    Friend Const DllMX_MXCHTYPE_Float As Short = 260
    Friend Const DllMX_MXCHTYPE_Double As Short = 264
    ''' <summary>
    ''' The data readers test (type And SizeMask) against 2 and 4 only. Float 260 gives 4 and is
    ''' then sent to the float reader by FloatMask, while Double 264 (&amp;H108) gives 8 and matches
    ''' neither branch.
    ''' </summary>
    Friend Const DllMX_MXCHTYPE_SizeMask As Short = &HFF        ' Low-order byte displays the element size 
    Friend Const DllMX_MXCHTYPE_FloatMask As Short = &H100
    Friend Const DllMX_MXCHTYPE_UnsignedMask As Short = &H200
    Friend Const DllMX_MXCHTYPE_LogMask As Short = &H400
    Friend Const DllMX_MXCHTYPE_AlternateMask As Short = &H800
    ''' <summary>
    ''' Alarm type codes 0 to 6. MXGetAlarmInfo and MXGetMeasData also accept 7 and 8, which have no
    ''' constant here.
    ''' </summary>
    Friend Const DllMX_MXALARM_None As Short = 0      ' none 
    Friend Const DllMX_MXALARM_High As Short = 1      ' high alarm 
    Friend Const DllMX_MXALARM_Low As Short = 2      ' low alarm 
    Friend Const DllMX_MXALARM_DiffHigh As Short = 3      ' delta High alarm 
    Friend Const DllMX_MXALARM_DiffLow As Short = 4      ' delta Low alarm 
    Friend Const DllMX_MXALARM_RateHigh As Short = 5      ' rate of change High alarm 
    Friend Const DllMX_MXALARM_RateLow As Short = 6      ' rate of change Low alarm 
    Friend Const DllMX_MXUNIT_None As Short = 0
    ''' <summary>
    ''' Unit type values are Integer because they sit in the upper 16 bits. TypeMask &amp;HFFFF0000
    ''' selects those bits, and SpNoMask is meant for the lower 16.
    ''' </summary>
    Friend Const DllMX_MXUNIT_MX100 As Integer = &H10000
    Friend Const DllMX_MXUNIT_MW100 As Integer = &H100000
    ''' <summary>
    ''' &amp;H80000000 as an Integer literal is only the sign bit, which is -2147483648.
    ''' </summary>
    Friend Const DllMX_MXUNIT_Math As Integer = &H80000000
    Friend Const DllMX_MXUNIT_TypeMask As Integer = &HFFFF0000
    ''' <summary>
    ''' &amp;HFFFFS is the Short -1. Widened to Integer for use as a mask, it becomes &amp;HFFFFFFFF
    ''' rather than &amp;H0000FFFF.
    ''' </summary>
    Friend Const DllMX_MXUNIT_SpNoMask As Short = &HFFFFS
    ''' <summary>
    ''' FIFO type value. The low nibble is the data layout (1 for scan, 2 for independent channel),
    ''' and bits &amp;HF0 give the time source (&amp;H10 for PC, &amp;H20 for device).
    ''' </summary>
    Friend Const DllMX_MXFFIFO_None As Short = 0
    Friend Const DllMX_MXFFIFO_TypeMask As Short = &HF
    Friend Const DllMX_MXFFIFO_TimeMask As Short = &HF0
    Friend Const DllMX_MXFFIFO_Scan As Short = 1 ' simultaneous scan data 
    Friend Const DllMX_MXFFIFO_Channel As Short = 2 ' independent channel data 
    Friend Const DllMX_MXFFIFO_PCTime As Short = &H10 ' PC time set
    Friend Const DllMX_MXFFIFO_MXTime As Short = &H20 ' MX100 time set
    ''' <summary>
    ''' The FIFO status tells whether the FIFO is complete through bit &amp;H1 only.
    ''' </summary>
    Friend Const DllMX_MXFFIFOST_Incomplete As Short = 0 ' incomplete 
    Friend Const DllMX_MXFFIFOST_Complete As Short = 1 ' complete 
    Friend Const DllMX_MXFFIFOST_CompleteMask As Short = &H1
    ''' <summary>
    ''' Per-record data status. Bits &amp;H700 (ValueMask) hold one state code from Normal 0 to
    ''' Invalid &amp;H700, the low byte (AlarmMask) holds alarm level bits 1, 2, 4 and 8, and
    ''' &amp;H8000 flags invalid. For example, &amp;H103 is PlusOver with alarm levels 1 and 2.
    ''' </summary>
    Friend Const DllMX_MXPDATAST_None As Short = &H0
    Friend Const DllMX_MXPDATAST_Normal As Short = &H0
    Friend Const DllMX_MXPDATAST_PlusOver As Short = &H100
    Friend Const DllMX_MXPDATAST_MinusOver As Short = &H200
    Friend Const DllMX_MXPDATAST_Skip As Short = &H300
    Friend Const DllMX_MXPDATAST_Lack As Short = &H400
    Friend Const DllMX_MXPDATAST_Illegal As Short = &H500
    Friend Const DllMX_MXPDATAST_NoData As Short = &H600
    Friend Const DllMX_MXPDATAST_Invalid As Short = &H700
    Friend Const DllMX_MXPDATAST_AlarmLevel01 As Short = &H1
    Friend Const DllMX_MXPDATAST_AlarmLevel02 As Short = &H2
    Friend Const DllMX_MXPDATAST_AlarmLevel03 As Short = &H4
    Friend Const DllMX_MXPDATAST_AlarmLevel04 As Short = &H8
    Friend Const DllMX_MXPDATAST_InvalidMask As Short = &H8000S
    Friend Const DllMX_MXPDATAST_ValueMask As Short = &H700
    Friend Const DllMX_MXPDATAST_AlarmMask As Short = &HFF
#End Region

    ''' <summary>
    ''' Native read handle shared by MXGetInfo, MXGetChDataInfo and MXGetFileElements, which copy
    ''' their lHandle argument into it. The other readers use a local handle, so only those three
    ''' replace this value.
    ''' </summary>
    Private handle As Integer
    Private i As Integer
    Private j As Integer
    'header access
    Private fileType As Short
    ''' <summary>
    ''' Header fields are overwritten by every DllMXGetFileHeader call, in MXGetGroupInfo,
    ''' MXGetInfo, MXGetFileElements and MXGetMeasDataEx. Their Short and Integer types match the
    ''' Declare's ByRef parameters.
    ''' </summary>
    Private fileStatus As Short
    Private startmsec As Integer
    Private stopReason As Integer
    Private creator As Integer
    Private timezonesec As Integer
    Private dst As Integer
    Private post As Integer
    Private startReason As Integer
    Private startTime As Integer
    Private endTime As Integer
    ''' <summary>
    ''' The count of referenced files, which MXGetInfo copies to its Long output lRefFileNum.
    ''' </summary>
    Private refFileNum As Integer
    Private dispChNumPerGroup As Integer
    ''' <summary>
    ''' MXGetInfo copies this to lAlarmPerCh. No other method here assigns that field.
    ''' </summary>
    Private alarmPerCh As Integer
    Private commentSize As Integer
    Private endmsec As Integer
    Private timeChg As Integer
    ''' <summary>
    ''' The channel count from the header. It bounds the channel loop in MXGetInfo and the channel
    ''' selection in MXGetMeasDataEx.
    ''' </summary>
    Private channelNum As Integer
    ''' <summary>
    ''' The group count from the header. It bounds the group loops in MXGetGroupInfo and MXGetInfo,
    ''' while MXGetFileElements reads six group names whatever it says.
    ''' </summary>
    Private groupNum As Integer
    Private markNum As Integer
    Private unitNum As Integer
    ''' <summary>
    ''' File number and PC start and end times, each held as an MXInt64 with two Integer halves.
    ''' </summary>
    Private FileNo As MXInt64
    Private startPCTime As MXInt64
    Private endPCTime As MXInt64
    'group access
    Private dispFormat As Integer
    ''' <summary>
    ''' Group slot fields named like those that DllMXGetFileGroupChInfo returns. MXGetGroupInfo
    ''' declares locals with the same names, so its slot reads leave these module fields untouched.
    ''' </summary>
    Private yaxisShow As Integer
    Private show As Integer
    ''' <summary>
    ''' channelNo receives the 0-based channel number from every DllMXGetFileChannelInfo call made
    ''' outside MXGetGroupInfo. Callers add 1 for display, so 0 becomes channel 1.
    ''' </summary>
    Private channelNo As Integer
    Private yaxisType As Integer
    Private meterType As Integer
    ''' <summary>
    ''' min and max also receive the channel display range from DllMXGetFileChannelInfo, which
    ''' MXGetChDataInfo returns as dChannelMinVal and dChannelMaxVal.
    ''' </summary>
    Private min As Double
    Private max As Double
    Private tripAShow As Integer
    Private minPos As Integer
    Private maxPos As Integer
    Private tripBShow As Integer
    Private tripA As Double
    Private tripB As Double
    'mark access
    Private markType As Short
    ''' <summary>
    ''' Mark fields filled by DllMXGetFileMarkData in MXGetMarkInfo. That method copies markGroup
    ''' and markColor to its outputs and maps markType to text.
    ''' </summary>
    Private markGroup As Short
    Private markColor As Integer
    Private markPCTime As MXInt64
    'unit access
    Private sessionNo As Integer
    Private unitType As Integer
    Private fifoNum As Integer
    ''' <summary>
    ''' serialNo is turned into text through DllMXSerialToString for MXGetInfo's sSerialNo and
    ''' MXGetFileElements' ti_S.
    ''' </summary>
    Private serialNo As MXInt64
    'fifo access
    Private FIFOType As Integer
    Private FIFOstatus As Integer
    ''' <summary>
    ''' interval is Long while DllMXGetFileFifoHeader takes ByRef Integer. VB passes a converted
    ''' Integer temporary and copies the result back, and interval * recordStep is then computed in
    ''' Long.
    ''' </summary>
    Private interval As Long
    ''' <summary>
    ''' The last product of interval and recordStep that MXGetInfo saw. A channel whose product
    ''' differs from it adds a new entry to the sample rate text.
    ''' </summary>
    Private interval_old As Long
    Private FIFOstartmsec As Integer
    ''' <summary>
    ''' The record count of the FIFO read last. MXGetInfo reports it per distinct sample rate.
    ''' </summary>
    Private dataNum As Integer
    Private recordStep As Integer
    Private FIFOstartTime As Integer
    Private FIFOendTime As Integer
    Private FIFOendmsec As Integer
    Private FIFOchannelNum As Integer
    'channel access
    Private chIndex As Integer
    Private chType As Integer
    ''' <summary>
    ''' The channel's position inside its FIFO. MXGetMeasDataEx passes it to the data readers.
    ''' </summary>
    Private fifoChNo As Integer
    ''' <summary>
    ''' unitNo and fifoNo come from the last DllMXGetFileChannelInfo call. MXGetInfo passes them to
    ''' DllMXGetFileFifoHeader, MXGetMeasDataEx passes them to the data readers, and MXGetMeasData
    ''' uses whatever values an earlier call left here.
    ''' </summary>
    Private unitNo As Integer
    Private fifoNo As Integer
    ''' <summary>
    ''' The number of decimal places of the channel, returned by MXGetChDataInfo and stored per
    ''' selected channel in MXGetMeasDataEx for AddDecimal.
    ''' </summary>
    Private decimalPoint As Integer
    Private rangeMin As Double
    Private originMin As Double
    Private originMax As Double
    Private rangeMax As Double
    'alarm access
    Private alarmType As Integer
    Private onValue As Double
    Private offValue As Double
    'time
    Private MI As Integer
    Private DD As Integer
    Private YY As Integer
    Private MM As Integer
    Private HH As Integer
    Private SS As Integer
    ''' <summary>
    ''' Scratch outputs for DisplayTimeMX in MXGetInfo. They are reused for the start time and then
    ''' the end time, so each result is copied out before the next call.
    ''' </summary>
    Private sTimeDate As String
    Private sTimeTime As String
    ''' <summary>
    ''' Copy of the header's alarms-per-channel count made by MXGetInfo. MXGetMeasData fills
    ''' sDataAlarmStatus only when this is above zero, so MXGetInfo must already have run on a file
    ''' with alarms.
    ''' </summary>
    Private lAlarmPerCh As Integer

#Region "   'functions"
    ''' <summary>
    ''' A Declare without Ansi, Unicode or Auto passes strings as ANSI. A ByVal String goes to the
    ''' native side as a char buffer of the string's length, which the native side may fill and
    ''' VB copies back (Mono cannot marshal a ByRef String here). Callers pass
    ''' FixedLengthString.Value, which VB copies to a temporary and writes back through the setter
    ''' after the call.
    ''' </summary>
    Friend Declare Function DllMXOpenReadFile Lib "DllMXFileAccess" (ByVal FileName As String, ByRef handle As Integer) As Integer
    ''' <summary>
    ''' Takes the handle ByRef, so the native side may change the caller's variable on close. Every
    ''' caller here closes only a handle it opened itself.
    ''' </summary>
    Friend Declare Sub DllMXCloseReadFile Lib "DllMXFileAccess" (ByRef handle As Integer)
    ''' <summary>
    ''' GUID(0) and refGUID(0) pass the first byte by reference, the way a buffer start is handed
    ''' over here, for the 17-byte arrays. The counts returned (groupNum, channelNum, unitNum,
    ''' markNum, alarmPerCh, commentSize) bound the later per-item calls.
    ''' </summary>
    Friend Declare Function DllMXGetFileHeader Lib "DllMXFileAccess" (ByVal handle As Integer, ByRef fileType As Short, ByRef fileStatus As Short, ByRef dst As Integer, ByRef timezonesec As Integer, ByRef post As Integer, ByRef creator As Integer, ByRef GUID As Byte, ByRef FileNo As MXInt64, ByRef startReason As Integer, ByRef stopReason As Integer, ByRef startPCTime As MXInt64, ByRef endPCTime As MXInt64, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef timeChg As Integer, ByRef commentSize As Integer, ByRef channelNum As Integer, ByRef alarmPerCh As Integer, ByRef groupNum As Integer, ByRef dispChPerGroup As Integer, ByRef markNum As Integer, ByRef refGUID As Byte, ByRef refFileNum As Integer, ByRef unitNum As Integer) As Integer
    ''' <summary>
    ''' size is the header's commentSize, and the text arrives in the 256-character comment buffer.
    ''' </summary>
    Friend Declare Function DllMXGetFileComment Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal size As Integer, ByVal comment As String) As Integer
    ''' <summary>
    ''' index is the 0-based group index. The name arrives in the 32-character groupName buffer.
    ''' </summary>
    Friend Declare Function DllMXGetFileGroupName Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByVal groupName As String) As Integer
    ''' <summary>
    ''' Returns one display slot of a group. channelNo receives the index of the channel shown in
    ''' the slot, and MXGetGroupInfo treats a negative value as an empty slot.
    ''' </summary>
    Friend Declare Function DllMXGetFileGroupChInfo Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal groupIndex As Integer, ByVal channelIndex As Integer, ByRef show As Integer, ByRef channelNo As Integer, ByRef yaxisShow As Integer, ByRef yaxisType As Integer, ByRef dispFormat As Integer, ByRef meterType As Integer, ByRef min As Double, ByRef max As Double, ByRef minPos As Integer, ByRef maxPos As Integer, ByRef tripAShow As Integer, ByRef tripBShow As Integer, ByRef tripA As Double, ByRef tripB As Double, ByRef Color As Integer) As Integer
    ''' <summary>
    ''' The mark label arrives in the 16-character markString buffer. pctime receives the mark's PC
    ''' time as an MXInt64.
    ''' </summary>
    Friend Declare Function DllMXGetFileMarkData Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef markType As Short, ByRef group As Short, ByRef Color As Integer, ByRef pctime As MXInt64, ByVal label As String) As Integer
    Friend Declare Function DllMXGetFileRefFileNo Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef FileNo As MXInt64) As Integer
    ''' <summary>
    ''' Three ByVal String buffers receive the tag, tag comment and unit text. unitNo, fifoNo and
    ''' fifoChNo locate the channel's data for the FIFO calls.
    ''' </summary>
    Friend Declare Function DllMXGetFileChannelInfo Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal chIndex As Integer, ByRef chType As Integer, ByRef channelNo As Integer, ByVal tagNo As String, ByVal tagComment As String, ByVal Unit As String, ByRef unitNo As Integer, ByRef fifoNo As Integer, ByRef fifoChNo As Integer, ByRef decimalPoint As Integer, ByRef originMin As Double, ByRef originMax As Double, ByRef min As Double, ByRef max As Double, ByRef rangeMin As Double, ByRef rangeMax As Double) As Integer
    ''' <summary>
    ''' chIndex selects the channel and alarmIndex the alarm within it. The type code and the on and
    ''' off values come back ByRef.
    ''' </summary>
    Friend Declare Function DllMXGetFileAlarmInfo Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal chIndex As Integer, ByVal alarmIndex As Integer, ByRef alarmType As Integer, ByRef onValue As Double, ByRef offValue As Double) As Integer
    ''' <summary>
    ''' unitIndex runs from 0 to unitNum - 1. MXGetInfo reads every unit to join their serial
    ''' numbers.
    ''' </summary>
    Friend Declare Function DllMXGetFileUnitHeader Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal unitIndex As Integer, ByRef unitType As Integer, ByRef serialNo As MXInt64, ByRef sessionNo As Integer, ByRef fifoNum As Integer) As Integer
    ''' <summary>
    ''' Writes the text form of serialNo into the 10-character serialNoStr buffer.
    ''' </summary>
    Friend Declare Sub DllMXSerialToString Lib "DllMXFileAccess" (ByRef serialNo As MXInt64, ByVal strSerial As String)
    ''' <summary>
    ''' unitIndex and fifoIndex are a channel's unitNo and fifoNo. interval times recordStep gives
    ''' the sample interval that MXGetInfo shows.
    ''' </summary>
    Friend Declare Function DllMXGetFileFifoHeader Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal unitIndex As Integer, ByVal fifoIndex As Integer, ByRef FIFOType As Integer, ByRef Status As Integer, ByRef interval As Integer, ByRef recordStep As Integer, ByRef dataNum As Integer, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef channelNum As Integer) As Integer
    ''' <summary>
    ''' The data readers return dataNum records starting at dataIndex into arrays passed by their
    ''' first element. Callers here size each array to the record count plus one, pass index 0 and
    ''' start at dataIndex 0.
    ''' </summary>
    Friend Declare Function DllMXGetFileFifoShortData Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal unitIndex As Integer, ByVal fiFoIndexInUnit As Integer, ByVal chIndexInFifo As Integer, ByVal dataNum As Integer, ByVal dataIndex As Integer, ByRef pctime As MXInt64, ByRef mxtime As Integer, ByRef mxmsec As Integer, ByRef Status As Short, ByRef Value As Short) As Integer
    Friend Declare Function DllMXGetFileFifoLongData Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal unitIndex As Integer, ByVal fiFoIndexInUnit As Integer, ByVal chIndexInFifo As Integer, ByVal dataNum As Integer, ByVal dataIndex As Integer, ByRef pctime As MXInt64, ByRef mxtime As Integer, ByRef mxmsec As Integer, ByRef Status As Short, ByRef Value As Integer) As Integer
    Friend Declare Function DllMXGetFileFifoFloatData Lib "DllMXFileAccess" (ByVal handle As Integer, ByVal unitIndex As Integer, ByVal fiFoIndexInUnit As Integer, ByVal chIndexInFifo As Integer, ByVal dataNum As Integer, ByVal dataIndex As Integer, ByRef pctime As MXInt64, ByRef mxtime As Integer, ByRef mxmsec As Integer, ByRef Status As Short, ByRef Value As Single) As Integer
    ''' <summary>
    ''' Splits device time in seconds into calendar parts. DisplayTimeMX and MXGetFileElements use
    ''' it.
    ''' </summary>
    Friend Declare Sub DllMXtoDateTime Lib "DllMXFileAccess" (ByVal time As Integer, ByRef pYear As Integer, ByRef pMonth As Integer, ByRef pDay As Integer, ByRef pHour As Integer, ByRef pMinute As Integer, ByRef pSecond As Integer)
#End Region

    ''' <summary>
    ''' VB array bounds are inclusive, so DllMX_GUID_BUF_NUM (16) gives 17 bytes each.
    ''' </summary>
    Private GUID(DllMX_GUID_BUF_NUM) As Byte
    Private refGUID(DllMX_GUID_BUF_NUM) As Byte
    ''' <summary>
    ''' FixedLengthString pads its Value with spaces and cuts longer text, so each .Value passed to
    ''' a Declare is a buffer of exactly the set length. The results are passed through
    ''' fkt_StrFilter with the same allowed-character list before use.
    ''' </summary>
    Private comment As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(256)
    Private groupName As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(32)
    Private markString As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(16)
    Private serialNoStr As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(10)
    Private tagNo As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(16)
    Private tagComment As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(32)
    Private Unit As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(8)
    ''' <summary>
    ''' Eleven-element scratch arrays (bounds 0 to 10). MXGetMeasData and MXGetMeasDataEx declare
    ''' local arrays with the same names, sized to the record count, which hide these.
    ''' </summary>
    Private dataPCTime(10) As MXInt64
    Private dataMXTime(10) As Integer
    Private datamxmsec(10) As Integer
    Private dataStatus(10) As Short
    Private shortData(10) As Short
    Private intData(10) As Integer
    Private floatData(10) As Single

    Friend Sub sub_MXClearValues()
    End Sub

    ''' <summary>
    ''' Fills one entry per group. The arrays grow with ReDim Preserve to groupNum entries; with
    ''' groupNum 0 they stay as passed. The name buffer is reset to spaces before each read so a
    ''' shorter name keeps no characters of the one before. Twenty slots are read for every group
    ''' whatever dispChNumPerGroup says; a slot that names no channel (index below 0) is skipped.
    ''' arGroupChannel(j) receives the channel number of each channel the slots name followed by a
    ''' comma, e.g. "0,1,4,", and arGroupChannelCount(j) their count.
    ''' </summary>
    Friend Sub MXGetGroupInfo(ByVal lhandle As Long, _
                              ByVal sFileName As String, _
                              ByRef arGroupName() As String, _
                              ByRef arGroupChannelCount() As Integer, _
                              ByRef arGroupChannel() As String)
        'fkt reads MX Header Info
        '*******************************************************************************
10:
        ' A caller's handle is narrowed with CInt and used as is. Only a handle of 0 makes this
        ' method open the file.
        Try
20:         Dim shortChNo As Short
30:         Dim groupIndex As Integer
40:         Dim localChIndex As Integer
50:         Dim show As Integer
60:         Dim channelNo As Integer
70:         Dim yaxisShow As Integer
80:         Dim yaxisType As Integer
90:         Dim dispFormat As Integer
100:        Dim meterType As Integer
110:        Dim min As Double
120:        Dim max As Double
130:        Dim minPos As Integer
140:        Dim maxPos As Integer
150:        Dim tripAShow As Integer
160:        Dim tripBShow As Integer
170:        Dim tripA As Double
180:        Dim tripB As Double
190:        Dim lColor As Integer
200:
210:
220:        Dim lReadHandle As Integer = CInt(lhandle)
230:        If lhandle = 0 Then
                ' DllMXOpenReadFile writes the new handle into lReadHandle, which the header,
                ' group and channel calls below all use.
                DllMXOpenReadFile(sFileName, lReadHandle)
            End If
240:        DllMXGetFileHeader(lReadHandle, fileType, fileStatus, dst, timezonesec, post, creator, GUID(0), FileNo, startReason, _
                               stopReason, startPCTime, endPCTime, startTime, startmsec, endTime, endmsec, timeChg, _
                               commentSize, channelNum, alarmPerCh, groupNum, dispChNumPerGroup, markNum, refGUID(0), _
                               refFileNum, unitNum)
            'groups
250:        For j As Integer = 0 To groupNum - 1
260:            groupName.Value = ""
270:            DllMXGetFileGroupName(lReadHandle, j, groupName.Value)
280:            ReDim Preserve arGroupName(j)
290:            ReDim Preserve arGroupChannelCount(j)
300:            ReDim Preserve arGroupChannel(j)
310:            arGroupName(j) = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
320:            arGroupChannelCount(j) = 0
                groupIndex = j
330:
                ' For each slot k, the group call yields a channel index in channelNo. That index
                ' then goes to DllMXGetFileChannelInfo, which overwrites channelNo with the
                ' channel's own number, so the text collects channel numbers rather than slot
                ' indexes.
                For k As Integer = 0 To 19
340:                DllMXGetFileGroupChInfo(lReadHandle, groupIndex, k, show, channelNo, yaxisShow, yaxisType, dispFormat, meterType, min, max, minPos, maxPos, tripAShow, tripBShow, tripA, tripB, lColor)
350:                localChIndex = channelNo
360:                If localChIndex >= 0 Then
370:                    chIndex = localChIndex
380:                    DllMXGetFileChannelInfo(lReadHandle, chIndex, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
390:                    shortChNo = CShort(channelNo)
400:                    arGroupChannel(j) &= shortChNo & ","
                        ' The comma list and the count grow together, one step per slot that names
                        ' a channel.
                        arGroupChannelCount(j) += 1
410:
                    End If
420:
                Next
430:
            Next j
            'close handle
440:        If lhandle = 0 Then
                ' Closed only when this method opened the file. A handle passed in stays open for
                ' the caller.
                DllMXCloseReadFile(lReadHandle)
            End If
450:
        Catch ex As Exception
460:        dy_sErrorMessage = "Error line: " & Err.Erl
470:        clsLog.Eventlog("AdvRptExcelV2.DllDXADVFileAccess.DXADVGetGroupInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
480:
        End Try
    End Sub

    ''' <summary>
    ''' Reads a file's header and turns it into display strings and counts. Codes become text, times
    ''' are formatted through DisplayTimeMX, and group names and unit serial numbers are each joined
    ''' into one string. Channel FIFOs are scanned for sample intervals and record counts. A handle
    ''' of 0 makes this method open and close the file.
    ''' </summary>
    Friend Sub MXGetInfo(ByVal lHandle As Integer, _
                                 ByVal sFileName As String, _
                                 ByRef lCRCStatus As Integer, _
                                 ByRef sFileType As String, _
                                 ByRef sDeviceType As String, _
                                 ByRef sSerialNo As String, _
                                 ByRef sFileStatus As String, _
                                 ByRef sPost As String, _
                                 ByRef sFileMessage As String, _
                                 ByRef lMeasChannelCount As Integer, _
                                 ByRef lValidDataCount As Integer, _
                                 ByRef sValidDataCount As String, _
                                 ByRef sStartDate As String, _
                                 ByRef sEndDate As String, _
                                 ByRef sSampleRate As String, _
                                 ByRef sStartReason As String, _
                                 ByRef sStopReason As String, _
                                 ByRef sCreator As String, _
                                 ByRef lGroupNum As Integer, _
                                 ByRef lChInGrpNum As Integer, _
                                 ByRef sGroupName As String, _
                                 ByRef lAlarmNum As Integer, _
                                 ByRef lEventNum As Integer, _
                                 ByRef lUserFlag As Integer, _
                                 ByRef lUnitNum As Integer, _
                                 ByRef sStartTimeMsec As String, _
                                 ByRef sEndTimeMsec As String, _
                                 Optional ByRef lRefFileNum As Long = Nothing, _
                                 Optional ByRef sStartTimeEasy As String = "", _
                                 Optional ByRef sEndTimeEasy As String = "", _
                                 Optional ByRef sStartTimeInSec As String = "", _
                                 Optional ByRef sStartTimeInMSec As String = "", _
                                 Optional ByRef lTimezoneInSec As Integer = Nothing)
        'fkt reads MX Header Info
        '*******************************************************************************
10:     Dim lStep As Integer
        ' The Catch logs the loop counter i and channelNum, so a failure inside the channel loop
        ' can be traced to a channel.
        Try
20:         Dim i As Integer
30:         Dim lFifoStartTime As Integer
40:
50:
60:
70:
80:         handle = lHandle
90:         If lHandle = 0 Then
100:            lStep = DllMXOpenReadFile(sFileName, handle)
110:
            End If
120:        DllMXGetFileHeader(handle, fileType, fileStatus, dst, timezonesec, post, creator, GUID(0), FileNo, startReason, _
                               stopReason, startPCTime, endPCTime, startTime, startmsec, endTime, endmsec, timeChg, _
                               commentSize, channelNum, alarmPerCh, groupNum, dispChNumPerGroup, markNum, refGUID(0), _
                               refFileNum, unitNum)
130:        lStep = DllMXGetFileComment(handle, commentSize, comment.Value)
140:        sFileMessage = fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
150:        lTimezoneInSec = timezonesec
160:        lRefFileNum = refFileNum
170:        lUnitNum = unitNum
180:        sFileType = IIf(fileType = DllMX_MXFILETYPE_Data, "DATA", "UNKNOWN")
190:        Select Case fileStatus
                ' Status text. An unknown code such as 5 becomes "-5-", because Str adds a leading
                ' space that Trim removes before the dashes are added.
                Case DllMX_MXFILESTS_None
                    sFileStatus = "Normal"
200:
                Case DllMX_MXFILESTS_Recover
                    sFileStatus = "Recovered"
210:
                Case DllMX_MXFILESTS_Loss
                    sFileStatus = "Loss"
220:
                Case Else
                    sFileStatus = "-" & Trim(Str(fileStatus)) & "-"
230:
            End Select
240:        Select Case post
                ' Post text. The Sync text keeps a trailing space, which ends up in the list box
                ' and in the returned array of fkt_ReadMXFileInfo.
                Case DllMX_MXFILEPOST_None
                    sPost = "None"
250:
                Case DllMX_MXFILEPOST_Sync
                    sPost = "Synchronized "
260:
                Case DllMX_MXFILEPOST_Comb
                    sPost = "Combined"
270:
                Case Else
                    sPost = "-" & Trim(Str(post)) & "-"
280:
            End Select
290:        Select Case creator
                ' MX and STDLogger both show "MX100". MXGetFileElements repeats this table, so
                ' change both together.
                Case DllMX_MXFCREATOR_None
                    sCreator = "Unknown"
300:
                Case DllMX_MXFCREATOR_MX
                    sCreator = "MX100"
310:
                Case DllMX_MXFCREATOR_STDLogger
                    sCreator = "MX100"
320:
                Case DllMX_MXFCREATOR_EXTLogger
                    sCreator = "MXLOGGER"
330:
                Case DllMX_MXFCREATOR_Composer
                    sCreator = "File Composer"
340:
                Case DllMX_MXFCREATOR_Viewer
                    sCreator = "Data Viewer"
350:
                Case DllMX_MXFCREATOR_MW
                    sCreator = "MW100"
360:
                Case Else
                    sCreator = "-" & Trim(Str(creator)) & "-"
370:
            End Select
380:        sDeviceType = sCreator
390:        lAlarmPerCh = alarmPerCh
400:        lMeasChannelCount = channelNum
410:        lEventNum = markNum
420:        DisplayTimeMX(startTime, startmsec, , sTimeDate, sTimeTime, sStartTimeEasy)
430:        sStartDate = sTimeDate
440:        sStartTimeMsec = sTimeTime
450:        sStartTimeInSec = startTime.ToString
460:        sStartTimeInMSec = startmsec.ToString("000")
470:        DisplayTimeMX(endTime, endmsec, , sTimeDate, sTimeTime, sEndTimeEasy)
480:        sEndDate = sTimeDate
490:        sEndTimeMsec = sTimeTime
500:
510:        Select Case startReason
                Case DllMX_MXFREASONSTART_None
                    sStartReason = "Unknown"
520:
                Case DllMX_MXFREASONSTART_Point
                    sStartReason = "first start"
530:
                Case DllMX_MXFREASONSTART_Continue
                    sStartReason = "Continue"
540:
                Case Else
                    sStartReason = "-" & Trim(Str(startReason)) & "-"
550:
            End Select
560:        Select Case stopReason
                ' Stop reason text, matched on the whole value like the other code tables.
                Case DllMX_MXFREASONSTOP_None
                    sStopReason = "Unknown"
570:
                Case DllMX_MXFREASONSTOP_Point
                    sStopReason = "completely stopped"
580:
                Case DllMX_MXFREASONSTOP_Continue
                    sStopReason = "Continue"
590:
                Case DllMX_MXFREASONSTOP_Incomplete
                    sStopReason = "Incomplete"
600:
                Case DllMX_MXFREASONSTOP_Error
                    sStopReason = "Error"
610:
                Case Else
                    sStopReason = "-" & Trim(Str(stopReason)) & "-"
620:
            End Select
630:        lGroupNum = groupNum
640:        lChInGrpNum = dispChNumPerGroup
650:        sGroupName = ""
660:        lStep = DllMXGetFileGroupName(handle, 0, groupName.Value)
670:        sGroupName = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
            'Groups
680:        For i = 1 To groupNum - 1
690:            groupName.Value = ""
700:            lStep = DllMXGetFileGroupName(handle, i, groupName.Value)
710:            sGroupName = sGroupName & " - " & fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
720:
            Next
730:
740:        lStep = DllMXGetFileUnitHeader(handle, 0, unitType, serialNo, sessionNo, fifoNum)
750:        DllMXSerialToString(serialNo, serialNoStr.Value)
760:        sSerialNo = fkt_StrFilter(serialNoStr.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
770:        For i = 1 To unitNum - 1
780:            lStep = DllMXGetFileUnitHeader(handle, i, unitType, serialNo, sessionNo, fifoNum)
790:            DllMXSerialToString(serialNo, serialNoStr.Value)
800:            sSerialNo &= "; " & fkt_StrFilter(serialNoStr.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
810:
            Next
820:        lStep = DllMXGetFileChannelInfo(handle, 0, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
830:        lStep = DllMXGetFileFifoHeader(handle, unitNo, fifoNo, FIFOType, FIFOstatus, interval, recordStep, dataNum, lFifoStartTime, FIFOstartmsec, FIFOendTime, FIFOendmsec, FIFOchannelNum)
840:        sSampleRate = interval * recordStep
850:        interval_old = interval * recordStep
860:        sValidDataCount = dataNum
870:        lValidDataCount = dataNum
880:        For i = 1 To channelNum
890:            lStep = DllMXGetFileChannelInfo(handle, i, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
900:            lStep = DllMXGetFileFifoHeader(handle, unitNo, fifoNo, FIFOType, FIFOstatus, interval, recordStep, dataNum, lFifoStartTime, FIFOstartmsec, FIFOendTime, FIFOendmsec, FIFOchannelNum)
910:            If interval * recordStep <> interval_old Then
920:                sSampleRate = sSampleRate & "; " & interval * recordStep
930:                interval_old = interval * recordStep
940:                sValidDataCount = sValidDataCount & "; " & dataNum
950:                If dataNum > lValidDataCount Then
                        ' lValidDataCount keeps the largest record count seen when a rate changes.
                        ' sValidDataCount lists one count per sample rate entry. For example,
                        ' channels with rates 1000, 1000 and 500 and counts 60, 60 and 120 give
                        ' "1000; 500", "60; 120" and 120.
                        lValidDataCount = dataNum
                    End If
960:
                End If
970:
            Next
            'close handle
980:        If lHandle = 0 Then
                ' Closed only when this method opened the file.
                DllMXCloseReadFile(handle)
            End If
990:
        Catch ex As Exception
1000:       dy_sErrorMessage = "Error line: " & Err.Erl & vbNewLine & _
                               "i:" & i & "  channelNum:" & channelNum
1010:       clsLog.Eventlog("AdvRptExcelV2.DllMXFileAccess.MXGetInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1020:
        End Try
    End Sub

    ''' <summary>
    ''' Reads one channel's description by its 0-based lChIndex and copies it out. The texts pass
    ''' through fkt_StrFilter, and the channel number is returned 1-based, so channelNo 0 gives
    ''' iChannelNo 1. The results also stay in the module channel fields, such as unitNo and fifoNo,
    ''' which MXGetMeasData reads.
    ''' </summary>
    Friend Sub MXGetChDataInfo(ByVal lHandle As Integer, _
                               ByVal sFileName As String, _
                               ByVal lChIndex As Integer, _
                               ByRef iChannelNo As Short, _
                               ByRef sChannelComment As String, _
                               ByRef sChannelTag As String, _
                               ByRef sChannelUnit As String, _
                               ByRef lChannelType As Integer, _
                               ByRef lChannelDecPoint As Integer, _
                               ByRef lChannelColor As Integer, _
                               ByRef dChannelMinVal As Double, _
                               ByRef dChannelMaxVal As Double, _
                               ByRef dChannelOriginMin As Double, _
                               ByRef dChannelOriginMax As Double, _
                               ByRef dChannelRangeMin As Double, _
                               ByRef dChannelRangeMax As Double)
        'fkt reads MX Header Info
        '*******************************************************************************
10:     Dim ret As Integer
        Try
20:
30:
            'create and read handle
40:         handle = lHandle
50:         If lHandle = 0 Then
                ' Opens the file only for a handle of 0. The new handle goes into the shared
                ' module field handle.
                DllMXOpenReadFile(sFileName, handle)
            End If
60:         ret = DllMXGetFileChannelInfo(handle, lChIndex, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)

            'Sonderzeichen entfernen
70:         lChannelType = chType
80:         sChannelComment = fkt_StrFilter(tagComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
90:         iChannelNo = channelNo + 1
100:        sChannelTag = fkt_StrFilter(tagNo.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
110:        sChannelUnit = fkt_StrFilter(Unit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
120:        lChannelDecPoint = decimalPoint
130:        dChannelMinVal = min
140:        dChannelMaxVal = max
150:        dChannelOriginMin = originMin
160:        dChannelOriginMax = originMax
170:        dChannelRangeMin = rangeMin
180:        dChannelRangeMax = rangeMax

            '*******************************************************************************
            'close handle
190:        If lHandle = 0 Then
                ' Closed only when this method opened the file.
                DllMXCloseReadFile(handle)
            End If
200:
        Catch ex As Exception
210:        dy_sErrorMessage = "Error line: " & Err.Erl
220:        clsLog.Eventlog("AdvRptExcelV2.DllMXFileAccess.MXGetChDataInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
230:
        End Try
    End Sub

    ''' <summary>
    ''' Sets the report tags ti_* for one file and returns them as a two-column array of tag name
    ''' and value. sub_clearFormatTags runs first. Then the comment, creator, first unit serial, six
    ''' group names and start date and time are set. The other tags in the array keep whatever value
    ''' they hold. On error, only the ti_O and ti_B pairs are returned.
    ''' </summary>
    Friend Function MXGetFileElements(ByVal lHandle As Integer, _
                                      ByVal sFileName As String) As Array
10:     Dim arData(,) As String
20:     Dim sCreator As String
        ' Filled by DllMXtoDateTime from the header start time. ti_YY takes the last two digits of
        ' the year, and ti_YYYY adds 19 in front of 70 to 99 and 20 in front of 00 to 69.
        Dim dateYY, dateMM, dateDD, hourHH, minuteMM, secSS As Integer
        Try
30:
40:         sub_clearFormatTags()
            'create and read handle
50:         handle = lHandle
60:         If lHandle = 0 Then
70:             DllMXOpenReadFile(sFileName, handle)
80:
            End If
90:         DllMXGetFileHeader(handle, fileType, fileStatus, dst, timezonesec, post, creator, GUID(0), FileNo, startReason, _
                               stopReason, startPCTime, endPCTime, startTime, startmsec, endTime, endmsec, timeChg, _
                               commentSize, channelNum, alarmPerCh, groupNum, dispChNumPerGroup, markNum, refGUID(0), _
                               refFileNum, unitNum)

            'File Message
100:        DllMXGetFileComment(handle, commentSize, comment.Value)
110:        ti_F = fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
120:
130:        Select Case creator
                ' The same texts as in MXGetInfo.
                Case DllMX_MXFCREATOR_None
                    sCreator = "Unknown"
140:
                Case DllMX_MXFCREATOR_MX
                    sCreator = "MX100"
150:
                Case DllMX_MXFCREATOR_STDLogger
                    sCreator = "MX100"
160:
                Case DllMX_MXFCREATOR_EXTLogger
                    sCreator = "MXLOGGER"
170:
                Case DllMX_MXFCREATOR_Composer
                    sCreator = "File Composer"
180:
                Case DllMX_MXFCREATOR_Viewer
                    sCreator = "Data Viewer"
190:
                Case DllMX_MXFCREATOR_MW
                    sCreator = "MW100"
200:
                Case Else
                    sCreator = "-" & Trim(Str(creator)) & "-"
210:
            End Select
220:        ti_R = sCreator
            'Unit 0  fifo 0  Read to get original FileNo
230:        DllMXGetFileUnitHeader(handle, 0, unitType, serialNo, sessionNo, fifoNum)
240:        DllMXSerialToString(serialNo, serialNoStr.Value)
250:        ti_S = fkt_StrFilter(serialNoStr.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
260:        DllMXGetFileGroupName(handle, 0, groupName.Value)
270:        ti_1 = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
280:        DllMXGetFileGroupName(handle, 1, groupName.Value)
290:        ti_2 = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
300:        DllMXGetFileGroupName(handle, 2, groupName.Value)
310:        ti_3 = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
320:        DllMXGetFileGroupName(handle, 3, groupName.Value)
330:        ti_4 = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
340:        DllMXGetFileGroupName(handle, 4, groupName.Value)
350:        ti_5 = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
360:        DllMXGetFileGroupName(handle, 5, groupName.Value)
370:        ti_6 = fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
            'Unit 0  fifo 0
380:
390:
400:
410:
420:
430:
440:        DllMXtoDateTime(startTime, dateYY, dateMM, dateDD, hourHH, minuteMM, secSS)

            'create formatted tags
450:        ti_DD = dateDD.ToString("00")
460:        ti_MM = dateMM.ToString("00")
470:        ti_YY = Right(dateYY.ToString("00"), 2)
480:        ti_HH = hourHH.ToString("00")
490:        ti__mm = minuteMM.ToString("00")
500:        ti_SS = secSS.ToString("00")
510:        ti_YYYY = IIf(Val(ti_YY) >= 70, "19" & ti_YY, "20" & ti_YY)
520:        ti_C1 = ""
530:        ti_C2 = ""
540:        ti_C3 = ""
            '*******************************************************************************
550:        If lHandle = 0 Then
                ' Closed only when this method opened the file. This happens before the array is
                ' built, which needs only the ti_* values.
                DllMXCloseReadFile(handle)
            End If
560:        arData = {{"ti_O", ti_O}, {"ti_B", ti_B}, {"ti_C", ti_C}, {"ti_C1", ti_C1}, {"ti_C2", ti_C2}, {"ti_C3", ti_C3}, {"ti_L", ti_L}, {"ti_LL", ti_LL}, {"ti_LLL", ti_LLL}, {"ti_LLLL", ti_LLLL}, {"ti_F", ti_F}, {"ti_DD", ti_DD}, {"ti_MM", ti_MM}, {"ti_YY", ti_YY}, {"ti_YYYY", ti_YYYY}, {"ti_HH", ti_HH}, {"ti__mm", ti__mm}, {"ti_SS", ti_SS}, {"ti_S", ti_S}, {"ti_1", ti_1}, {"ti_2", ti_2}, {"ti_3", ti_3}, {"ti_4", ti_4}, {"ti_5", ti_5}, {"ti_6", ti_6}, {"ti_7", ti_7}, {"ti_8", ti_8}, {"ti_9", ti_9}, {"ti_10", ti_10}, {"ti_11", ti_11}, {"ti_12", ti_12}, {"ti_13", ti_13}, {"ti_14", ti_14}, {"ti_15", ti_15}, {"ti_16", ti_16}, {"ti_17", ti_17}, {"ti_18", ti_18}, {"ti_19", ti_19}, {"ti_20", ti_20}, {"ti_21", ti_21}, {"ti_22", ti_22}, {"ti_23", ti_23}, {"ti_24", ti_24}, {"ti_25", ti_25}, {"ti_26", ti_26}, {"ti_27", ti_27}, {"ti_28", ti_28}, {"ti_29", ti_29}, {"ti_30", ti_30}, {"ti_31", ti_31}, {"ti_32", ti_32}, {"ti_33", ti_33}, {"ti_34", ti_34}, {"ti_35", ti_35}, {"ti_36", ti_36}, {"ti_R", ti_R}}
570:        Return arData
        Catch ex As Exception
590:        dy_sErrorMessage = "Error line: " & Err.Erl
600:        clsLog.Eventlog("AdvRptExcelV2.DllMXFileAccess.MXGetFileElements", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
610:        arData = {{"ti_O", ti_O}, {"ti_B", ti_B}}
620:        Return arData
        End Try
    End Function

    ''' <summary>
    ''' Reads alarm alarmNo of the channel held in the module field chIndex, last set by
    ''' MXGetGroupInfo or MXGetMeasDataEx. It returns the type as long and short text together with
    ''' the on and off values. lAlarmChannelNo is chIndex + 1.
    ''' </summary>
    Friend Sub MXGetAlarmInfo(ByVal lHandle As Integer, _
                              ByVal sFileName As String, _
                              ByVal alarmNo As Integer, _
                              ByRef lAlarmChannelNo As Integer, _
                              ByRef sAlarmType As String, _
                              ByRef sAlarmTypeShort As String, _
                              ByRef dAlarmOnValue As Double, _
                              ByRef dAlarmOffValue As Double)
        'fkt reads MX Header Info
        '*******************************************************************************
10:
        Try
20:
30:
            'create and read handle
40:         Dim lReadHandle As Integer = lHandle
50:         If lHandle = 0 Then
                ' Opens the file only for a handle of 0, writing the new handle into the local
                ' lReadHandle.
                DllMXOpenReadFile(sFileName, lReadHandle)
            End If
60:         DllMXGetFileAlarmInfo(lReadHandle, chIndex, alarmNo, alarmType, onValue, offValue)
70:         If lHandle = 0 Then
                ' The file is closed before the mapping below, which uses only the values already
                ' copied into alarmType, onValue and offValue.
                DllMXCloseReadFile(lReadHandle)
            End If
80:         lAlarmChannelNo = chIndex + 1
90:         Select Case alarmType
                Case DllMX_MXALARM_None
                    sAlarmType = "OFF"
                    sAlarmTypeShort = "OFF"
100:
                Case DllMX_MXALARM_High
                    sAlarmType = "Absolute value High"
                    sAlarmTypeShort = "H"
110:
                Case DllMX_MXALARM_Low
                    sAlarmType = "Absolute value Low"
                    sAlarmTypeShort = "L"
120:
                Case DllMX_MXALARM_DiffHigh
                    sAlarmType = "Difference High"
                    sAlarmTypeShort = "dH"
130:
                Case DllMX_MXALARM_DiffLow
                    sAlarmType = "Difference Low"
                    sAlarmTypeShort = "dL"
140:
                Case DllMX_MXALARM_RateHigh
                    sAlarmType = "Rate of change High"
                    sAlarmTypeShort = "rH"
150:
                Case DllMX_MXALARM_RateLow
                    sAlarmType = "Rate of change Low"
                    sAlarmTypeShort = "rL"
160:
                Case 7 'DllMX_MXALARM_TimeHigh = 7 for MW versions
                    sAlarmType = "Delay High"
                    sAlarmTypeShort = "tH"
170:
                Case 8 'DllMX_MXALARM_TimeLow = 8
                    sAlarmType = "Delay Low"
                    sAlarmTypeShort = "tL"
180:
                ' For other codes, sAlarmType becomes empty while sAlarmTypeShort keeps the value
                ' the caller passed in.
                Case Else
                    sAlarmType = ""
190:
            End Select
200:        dAlarmOnValue = onValue
210:        dAlarmOffValue = offValue
220:
        Catch ex As Exception
230:        dy_sErrorMessage = "Error line: " & Err.Erl
240:        clsLog.Eventlog("AdvRptExcelV2.DllMXFileAccess.MXGetAlarmInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
250:
        End Try
    End Sub

    ''' <summary>
    ''' Reads mark MarkNo, the index passed straight to the native call, and returns its color,
    ''' group, type text and filtered label.
    ''' </summary>
    Friend Sub MXGetMarkInfo(ByVal lHandle As Integer, _
                             ByVal sFileName As String, _
                             ByVal MarkNo As Integer, _
                             ByRef lMarkColor As Integer, _
                             ByRef sMarkDataType As String, _
                             ByRef iMarkGroup As Short, _
                             ByRef sMarkMessage As String)
        'fkt reads MX104 Header Info
        '*******************************************************************************
10:     Dim returnValue As Integer
        Try
20:
30:
            'create and read handle
40:         Dim lReadHandle As Integer = lHandle
50:         If lHandle = 0 Then
                ' Opens the file only for a handle of 0. The new handle goes into lReadHandle, and
                ' returnValue is then overwritten by the mark call.
                returnValue = DllMXOpenReadFile(sFileName, lReadHandle)
            End If
60:         returnValue = DllMXGetFileMarkData(lReadHandle, MarkNo, markType, markGroup, markColor, markPCTime, markString.Value)
70:         Select Case markType
                ' Each Case compares the whole mark type, with the masks listed as values too. A
                ' type equal to &HF00 therefore reads "CreatorMask", and a combined value such as
                ' &H101 falls to "unknown".
                Case DllMX_MXMARK_None
                    sMarkDataType = "None"
80:
                Case DllMX_MXMARK_TypeMask
                    sMarkDataType = "TypeMask"
90:
                Case DllMX_MXMARK_CreatorMask
                    sMarkDataType = "CreatorMask"
100:
                Case DllMX_MXMARK_Left
                    sMarkDataType = "Left"
110:
                Case DllMX_MXMARK_Right
                    sMarkDataType = "Right"
120:
                Case DllMX_MXMARK_Center
                    sMarkDataType = "Center"
130:
                Case DllMX_MXMARK_Flag
                    sMarkDataType = "Flag"
140:
                Case DllMX_MXMARK_DispTime
                    sMarkDataType = "DispTime"
150:
                Case DllMX_MXMARK_Math
                    sMarkDataType = "Math"
160:
                Case DllMX_MXMARK_Monitor
                    sMarkDataType = "Monitor"
170:
                Case DllMX_MXMARK_Viewer
                    sMarkDataType = "Viewer"
180:
                Case DllMX_MXMARK_Unit
                    sMarkDataType = "Unit"
190:
                ' DllMX_MXMARK_Trigger is the Short -32768, compared against the Short markType.
                Case DllMX_MXMARK_Trigger
                    sMarkDataType = "Trigger"
210:
                Case Else
                    sMarkDataType = "unknown"
220:
            End Select
230:        iMarkGroup = markGroup
240:        lMarkColor = markColor
            'Sonderzeichen entfernen
250:        sMarkMessage = fkt_StrFilter(markString.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
            '*******************************************************************************
            'close handle
260:        If lHandle = 0 Then
                ' Closed only when this method opened the file.
                DllMXCloseReadFile(lReadHandle)
            End If
270:
        Catch ex As Exception
280:        dy_sErrorMessage = "Error line: " & Err.Erl
290:        clsLog.Eventlog("AdvRptExcelV2.DllMXFileAccess.MXGetMarkInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
300:
        End Try
    End Sub

    ''' <summary>
    ''' Reads raw values for the channels in the 1-based arrays and writes them, scaled by
    ''' AddDecimal, into dDatamin(record + 1, channel), with row 0 holding the channel number from
    ''' sChIndex. Every channel is read from the unitNo and fifoNo left in the module fields by an
    ''' earlier DllMXGetFileChannelInfo call, at FIFO position i - 1. Record times are then computed
    ''' in place into sDate, sTime, sTimeEasy and sTimeMsec, from the start and step passed in those
    ''' same arrays.
    ''' </summary>
    Friend Sub MXGetMeasData(ByVal lHandle As Integer, _
                             ByVal sFileName As String, _
                             ByRef sChIndex() As String, _
                             ByRef iValidNum As Integer, _
                             ByRef iDecPoint() As Integer, _
                             ByRef sDate() As String, _
                             ByRef sTime() As String, _
                             ByRef sTimeEasy() As String, _
                             ByRef sTimeMsec() As String, _
                             ByRef dDatamin(,) As Double, _
                             ByRef lChannelDataType() As Integer, _
                             ByRef sDataAlarmStatus(,) As String, _
                             Optional ByRef bEventFile As Boolean = False)
        'fkt reads MX100 Data Info. Different from MX104
10:
        ' shortChCount is UBound(sChIndex) - 1. With sChIndex bounds 0 to 4, channels 1 to 3 are
        ' read.
        Try
20:         Dim sBuff As String = ""
30:         Dim i As Integer
40:         Dim k As Integer
50:         Dim mxTimeSec As Integer
60:         Dim mxTimeMSec As Integer
70:         Dim iDummy As Integer
80:         Dim lMsecTime As Integer
90:         Dim PCTime As Long
100:        Dim PCTimeEasy As Long
110:
120:        Dim shortChCount As Short = CShort(UBound(sChIndex) - 1)
            'Define Allocate Memory
            Dim dataNums As Integer
130:        dataNums = iValidNum
140:
150:        Dim dataPCTime(dataNums) As MXInt64
160:
170:        Dim dataMXTime(dataNums) As Integer
180:
190:        Dim datamxmsec(dataNums) As Integer
200:
210:        Dim dataStatus(dataNums) As Short
220:
230:        Dim shortData(dataNums) As Short
240:
250:        Dim intData(dataNums) As Integer
260:
270:        Dim floatData(dataNums) As Single
280:
290:
300:
310:
320:
330:        Dim lReadHandle As Integer = lHandle
340:        If lHandle = 0 Then
                ' Opens the file only for a handle of 0, writing the new handle into lReadHandle.
                DllMXOpenReadFile(sFileName, lReadHandle)
            End If
350:        For i = 1 To shortChCount
360:            Dim mxShChNo As Short = CShort(i - 1)
                'Check for ShortData (Type 2) (MX100)
370:            If (lChannelDataType(i) And DllMX_MXCHTYPE_SizeMask) = DllMX_MXCHTYPE_Short Then
380:                DllMXGetFileFifoShortData(lReadHandle, unitNo, fifoNo, mxShChNo, dataNums, 0, dataPCTime(0), dataMXTime(0), datamxmsec(0), dataStatus(0), shortData(0))
390:                For k = 0 To iValidNum - 1
400:                    dDatamin(k + 1, i) = AddDecimal(shortData(k), iDecPoint(i))
410:
                    Next k
420:
                ElseIf (lChannelDataType(i) And DllMX_MXCHTYPE_SizeMask) = DllMX_MXCHTYPE_Long Then
                    'IF this is NOT a FLOAT measurement
430:                If (lChannelDataType(i) And DllMX_MXCHTYPE_FloatMask) <> DllMX_MXCHTYPE_FloatMask Then
440:                    DllMXGetFileFifoLongData(lReadHandle, unitNo, fifoNo, mxShChNo, dataNums, 0, dataPCTime(0), dataMXTime(0), datamxmsec(0), dataStatus(0), intData(0))
450:                    For k = 0 To iValidNum - 1
460:                        dDatamin(k + 1, i) = AddDecimal(intData(k), iDecPoint(i))
470:
                        Next k
480:
                    Else
490:                    DllMXGetFileFifoFloatData(lReadHandle, unitNo, fifoNo, mxShChNo, dataNums, 0, dataPCTime(0), dataMXTime(0), datamxmsec(0), dataStatus(0), floatData(0))
500:                    For k = 0 To iValidNum - 1
510:                        dDatamin(k + 1, i) = AddDecimal(CInt(floatData(k)), iDecPoint(i))
520:
                        Next k
530:
                    End If
540:
                End If
                'MW Ch No.
550:            dDatamin(0, i) = Val(sChIndex(i))
                'AlarmStatus
560:            If lAlarmPerCh > 0 Then
570:                For k = 0 To (iValidNum - 1)
580:                    Select Case dataStatus(k)
                            ' The alarm types as in MXGetAlarmInfo, with the delay types 7 and 8.
                            ' sBuff keeps its last text, starting from "", so a status outside 0
                            ' to 8, such as &H101, repeats the previous record's text.
                            Case DllMX_MXALARM_None
590:
600:                            sBuff = "OFF"
610:
                            Case DllMX_MXALARM_High
620:
630:                            sBuff = "H"
640:
                            Case DllMX_MXALARM_Low
650:
660:                            sBuff = "L"
670:
                            Case DllMX_MXALARM_DiffHigh
680:
690:                            sBuff = "dH"
700:
                            Case DllMX_MXALARM_DiffLow
710:
720:                            sBuff = "dL"
730:
                            Case DllMX_MXALARM_RateHigh
740:
750:                            sBuff = "rH"
760:
                            Case DllMX_MXALARM_RateLow
770:
780:                            sBuff = "rL"
790:
                            Case 7
800:
810:                            sBuff = "tH"
820:
                            Case 8
830:
840:                            sBuff = "tL"
850:
                            Case Else
860:
870:
                        End Select
880:                    sDataAlarmStatus(k + 1, i) = sBuff
890:
                    Next k
900:
                End If
910:
            Next i
920:
930:
940:
950:
960:
970:
980:        Dim sMsecArray() As String = Split(sTimeMsec(0), ";")
990:        For iDummy = 0 To UBound(sMsecArray)
1000:           sMsecArray(iDummy) = fkt_StrFilter(sMsecArray(iDummy), "0123456789-+.,", True)
1010:
            Next iDummy
1020:       lMsecTime = Convert.ToInt32(sMsecArray(0))
1030:
1040:
1050:       mxTimeSec = lMsecTime \ 1000
1060:       mxTimeMSec = lMsecTime Mod 1000
1070:       PCTime = Convert.ToInt32(sTime(0))
1080:       PCTimeEasy = Convert.ToInt32(sTimeEasy(0))
1090:       iDummy = 0
1100:       Dim d1 As Date = DisplayTimeMX(CInt(PCTime), CInt(PCTimeEasy))
1110:       sDate(iDummy) = d1.ToShortDateString
1120:       sTimeEasy(iDummy) = d1.ToLongTimeString
1130:       sTimeMsec(iDummy) = PCTimeEasy.ToString("000")
1140:       sTime(iDummy) = sTimeEasy(iDummy) & "." & PCTimeEasy.ToString("000")
1150:       For iDummy = 1 To iValidNum - 1
1160:           PCTime = PCTime + mxTimeSec
1170:           PCTimeEasy = PCTimeEasy + mxTimeMSec
                ' The step comes from the first entry of sTimeMsec(0) split at ";", for example
                ' "1500; 500" gives 1500 ms, that is 1 s and 500 ms. The start seconds and
                ' milliseconds come from sTime(0) and sTimeEasy(0). Milliseconds carry into
                ' seconds: from 600 ms, adding 500 gives 1100, which becomes 1 s more and 100 ms,
                ' so the record lands 2 s later at 100 ms.
                If PCTimeEasy >= 1000 Then
                    PCTime = PCTime + 1
                    PCTimeEasy = PCTimeEasy - 1000
                End If
1180:           Dim d2 As Date = DisplayTimeMX(CInt(PCTime), CInt(PCTimeEasy))
1190:           sDate(iDummy) = d2.ToShortDateString
1200:           sTimeEasy(iDummy) = d2.ToLongTimeString
1210:           sTimeMsec(iDummy) = PCTimeEasy.ToString("000")
1220:           sTime(iDummy) = sTimeEasy(iDummy) & "." & PCTimeEasy.ToString("000")
1230:
            Next
            'close handle
1240:       If lHandle = 0 Then
                ' Closed only when this method opened the file.
                DllMXCloseReadFile(lReadHandle)
            End If
1250:
        Catch ex As Exception
1260:       dy_sErrorMessage = "Error line: " & Err.Erl
1270:       clsLog.Eventlog("AdvRptExcelV2.DllMXFileAccess.MXGetMeasData", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1280:
        End Try
    End Sub

    ''' <summary>
    ''' Splits a time of day in milliseconds into hours, minutes, seconds and milliseconds, so
    ''' 3,723,456 gives 1 h, 2 min, 3 s and 456 ms. A value of a full day (86,400,000) or more is
    ''' treated as midnight of the next day. The ByRef input is reset to 0 and dy_sStartDate moves
    ''' one day forward, so the caller's running date advances.
    ''' </summary>
    Private Function fkt_MsecToTime(ByRef dy_lTimeInMsec As Integer, _
                                    ByRef dy_sStartDate As String, _
                                    ByRef sDate As String, _
                                    ByRef sTime As String, _
                                    ByRef sTimeEasy As String, _
                                    ByRef sTimeMsec As String) As String
        'fkt converts Msec to hh:mm:ss

        ' now we know that dy_lTimeInMsec < 24 h, find out HH value:
        Dim iHH As Integer
        Dim iMM As Integer
        Dim iSS As Integer
        Dim iMS As Short

        Dim dateDay As DateTime
        Dim intRest As Integer

        If dy_lTimeInMsec >= 24 * 3600 * 1000 Then
            dy_lTimeInMsec = 0
            iMS = 0
            ' ToOADate counts days as a Double, so adding 1 moves the date exactly one calendar
            ' day.
            dateDay = DateTime.FromOADate(CDate(dy_sStartDate).ToOADate + 1)

            sDate = Convert.ToDateTime(dateDay, gl_CultureOriginal).ToShortDateString
            dy_sStartDate = sDate
        Else
            iHH = dy_lTimeInMsec \ (3600 * 1000)
            intRest = dy_lTimeInMsec Mod (3600 * 1000)
            iHH.ToString("00")

            iMM = intRest \ (60 * 1000)
            intRest = intRest Mod (60 * 1000)
            iMM.ToString("00")

            iSS = intRest \ (1000)
            intRest = intRest Mod (1000)
            iSS.ToString("00")
            iMS = CShort(intRest)
            sDate = dy_sStartDate
        End If

        ' Three-digit milliseconds, for example 7 gives "007".
        sTimeMsec = iMS.ToString("000")
        sTimeEasy = CDate(HH & ":" & MI & ":" & SS).ToLongTimeString

        sTime = sTimeEasy & "." & sTimeMsec
        Return ""
    End Function

    ''' <summary>
    ''' Converts "HH:MM:SS.mss" to milliseconds of the day, so "01:02:03.456" gives 3,600,000 +
    ''' 120,000 + 3,000 + 456 = 3,723,456. When sDate is given, a term of year × 3,600,000 + month ×
    ''' 60,000 + day × 1,000 is added; without it that term is 0. An empty sTimeMsec returns 0.
    ''' </summary>
    Friend Function fkt_DateTimeToMsec(ByRef sTimeMsec As String, _
                                       Optional ByRef sDate As String = "") As Integer
        ' converts date msec formated as HH:MM:SS.mss to
        ' Msec
        '*******************************************************************************
        Dim lDay As Integer
        Dim lTime As Integer
        Dim iMsec As String = ""
        Dim oDateTime As DateTime
        Dim strTimeOnly As String = ""

        If sTimeMsec.Length > 0 Then

            ' if the date value is provided, calculate the ms since
            ' January 1 in the year and add to lTime
            If sDate.Length > 0 Then
                oDateTime = CDate(sDate)
                Dim iDay As Integer = oDateTime.Day
                Dim iMonth As Integer = oDateTime.Month
                Dim iYear As Integer = oDateTime.Year

                ' YES I AM AWARE of the original VC6 code dividing the ms value
                ' by 1000 to get the number of seconds (bug)
                ' This time will be added to an "original month".
                lDay = iYear * 3600 * 1000 + iMonth * 60 * 1000 + iDay * 1000
            Else
                lDay = 0
            End If

            Dim iPos As Integer = InStrRev(sTimeMsec, ".")
            If iPos > 0 Then
                ' The digits after the last dot are read with Val as a whole number of
                ' milliseconds, so ".045" gives 45 and ".5" gives 5. Callers must pass three-digit
                ' milliseconds.
                iMsec = Convert.ToString(Val(Right(sTimeMsec, Len(sTimeMsec) - iPos)))
                strTimeOnly = Left(sTimeMsec, iPos - 1)
            End If

            ' The part before the dot is parsed as a time using the current culture's rules.
            Dim dtTimeOnly As DateTime = Convert.ToDateTime(strTimeOnly)
            Dim lHour As Integer = Hour(dtTimeOnly)
            Dim lMin As Integer = Minute(dtTimeOnly)
            Dim lSec As Integer = Second(dtTimeOnly)

            lTime = CInt(lHour * 3600 * 1000 + lMin * 60 * 1000 + lSec * 1000 + CDbl(iMsec))

            fkt_DateTimeToMsec = lDay + lTime
        Else
            fkt_DateTimeToMsec = 0
        End If
    End Function

    ''' <summary>
    ''' Turns device seconds plus milliseconds into date and time texts and a Date value. The parts
    ''' are rebuilt as "Y/M/D" and "H:M:S" strings and parsed again with CDate, so the result
    ''' follows the current culture's parsing. Milliseconds appear only in the strings; the returned
    ''' Date holds whole seconds.
    ''' </summary>
    Friend Function DisplayTimeMX(ByVal timeSec As Integer, _
                         ByVal timemsec As Integer, _
                         Optional ByRef sDateTime As String = "", _
                         Optional ByRef sDate As String = "", _
                         Optional ByRef sTime As String = "", _
                         Optional ByRef sTimeEasy As String = "", _
                         Optional ByRef sTimeMsec As String = "") As Date
        'fkt converts MX format of time in msec to formated hh:mm:ss.msec
        Dim hourHH, minuteMM, secSS As Integer
        Dim dateDD, dateMM, dateYY As Integer
        Dim d As Date
        ' The native library splits timeSec into year, month, day, hour, minute and second.
        DllMXtoDateTime(timeSec, dateYY, dateMM, dateDD, hourHH, minuteMM, secSS)

        'create formatted tags
        d = CDate(dateYY & "/" & dateMM & "/" & dateDD)
        sDate = Convert.ToDateTime(d, gl_CultureOriginal).ToShortDateString
        ' For example, timemsec 45 gives sTimeMsec "045", and sTime becomes the long time text
        ' followed by ".045".
        sTimeMsec = timemsec.ToString("000")
        sTimeEasy = CDate(hourHH & ":" & minuteMM & ":" & secSS).ToLongTimeString
        sTime = sTimeEasy & "." & sTimeMsec
        sDateTime = sDate & " " & sTime

        ' MXGetMeasData and MXGetMeasDataEx use this return value and format it again with
        ' ToShortDateString and ToLongTimeString.
        Return CDate(dateYY & "/" & dateMM & "/" & dateDD & " " & hourHH & ":" & minuteMM & ":" & secSS)
    End Function

    ''' <summary>
    ''' Shows a file's header in a list box and returns the same facts as name and value pairs.
    ''' lReadFileHandle stays at its default of 0, so MXGetInfo opens and closes the file itself. On
    ''' error, the log text is shown in the list box line by line and Nothing is returned.
    ''' </summary>
    Friend Function fkt_ReadMXFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        '-------------------------------------------------------------------------------
        Dim sbDebug As New System.Text.StringBuilder
        ' The debug text starts with the method and file name, so the log and the list box show
        ' which file failed.
        sbDebug.Append("DllMXFileAccess.fkt_ReadMXFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        '-------------------------------------------------------------------------------
        Try
10:
20:         Dim lReadFileHandle As Integer, lCRCStatus As Integer
30:         Dim sFileType As String = ""
40:         Dim sDeviceType As String = ""
50:         Dim sSerialNo As String = ""
60:         Dim sFileMessage As String = ""
70:         Dim lMeasChannelCount As Integer
80:         Dim lValidDataCount As Integer
90:         Dim sValidDataCount As String = ""
100:        Dim sStartDate As String = ""
110:        Dim sEndDate As String = ""
120:        Dim sStartTimeEasy As String = ""
130:        Dim sEndTimeEasy As String = ""
140:        Dim sStartTimeMsec As String = ""
150:        Dim sEndTimeMsec As String = ""
160:        Dim sSampleRate As String = ""
170:        Dim sTimeCorrect As String = ""
180:        Dim sPost As String = ""
190:        Dim sFileStatus As String = ""
200:        Dim sStartReason As String = ""
210:        Dim sStopReason As String = ""
220:        Dim sCreator As String = ""
230:        Dim sGroupName As String = ""
240:        Dim lGroupNum As Integer, lChInGrpNum As Integer
250:        Dim lAlarmNum As Integer, lEventNum As Integer
260:        Dim lUserFlag As Integer, lUnitNum As Integer
270:        Dim lRefFileNum As Long
280:        Dim lTimezoneInSec As Integer
290:
300:
310:
320:        MXGetInfo(lReadFileHandle, _
                      sFileName, _
                      lCRCStatus, _
                      sFileType, _
                      sDeviceType, _
                      sSerialNo, _
                      sFileStatus, _
                      sPost, _
                      sFileMessage, _
                      lMeasChannelCount, _
                      lValidDataCount, _
                      sValidDataCount, _
                      sStartDate, _
                      sEndDate, _
                      sSampleRate, _
                      sStartReason, _
                      sStopReason, _
                      sCreator, _
                      lGroupNum, _
                      lChInGrpNum, _
                      sGroupName, _
                      lAlarmNum, _
                      lEventNum, _
                      lUserFlag, _
                      lUnitNum, _
                      sStartTimeMsec, _
                      sEndTimeMsec, _
                      lRefFileNum, _
                      sStartTimeEasy, _
                      sEndTimeEasy, , , lTimezoneInSec)
            'Message boxes im Listbox ausgeben
            '**********************************
330:        With obj_lstview.Items
340:            .Clear()
350:            If lCRCStatus > 0 Then
360:                .Add(vbTab & "File damaged!")
370:
                End If
380:            .Add("File Type: " & vbTab & sFileType)
390:            .Add("Device Type: " & vbTab & sDeviceType)
400:            .Add("Serial No: " & vbTab & sSerialNo)
410:            .Add("File Message: " & vbTab & sFileMessage)
420:            .Add("Post: " & vbTab & vbTab & sPost)
430:            .Add("File Status: " & vbTab & sFileStatus)
440:            .Add("Meas. Ch. Count: " & vbTab & lMeasChannelCount.ToString)
450:            .Add("Sampling Int.: " & vbTab & sSampleRate)
460:            .Add("Data Count: " & vbTab & sValidDataCount)
470:            .Add("Unit Num.: " & vbTab & lUnitNum.ToString)
480:            .Add("Ref Num.: " & vbTab & lRefFileNum.ToString)
490:            .Add("Start Time: " & vbTab & sStartDate & " " & sStartTimeMsec)
500:            .Add("End Time: " & vbTab & sEndDate & " " & sEndTimeMsec)
510:            .Add("Timezone: " & vbTab & lTimezoneInSec.ToString)
520:            .Add("Event Num.: " & vbTab & lEventNum.ToString)
530:            .Add("Time Correct.: " & vbTab & sTimeCorrect)
540:            .Add("Start Reason: " & vbTab & sStartReason)
550:            .Add("Stop Reason: " & vbTab & sStopReason)
560:            .Add("Creator:        " & vbTab & sCreator)
570:            .Add("Group Name: " & vbTab & sGroupName)
580:
            End With
            '**********************************
590:        Dim arData(,) As String = {{"sFileType", sFileType}, _
                                        {"sDeviceType", sDeviceType}, _
                                        {"SSerialNo", sSerialNo}, _
                                        {"sFileMessage", sFileMessage}, _
                                        {"sPost", sPost}, _
                                        {"sFileStatus", sFileStatus}, _
                                        {"lMeasChannelCount", lMeasChannelCount.ToString}, _
                                        {"sSampleRate", sSampleRate}, _
                                        {"sValidDataCount", sValidDataCount}, _
                                        {"lUnitNum", lUnitNum.ToString}, _
                                        {"sStartDate", sStartDate & " " & sStartTimeMsec}, _
                                        {"sEndDate", sEndDate & " " & sEndTimeMsec}, _
                                        {"sStartTimeEasy", sStartTimeEasy}, _
                                        {"sEndTimeEasy", sEndTimeEasy}, _
                                        {"lAlarmNum", lAlarmNum.ToString}, _
                                        {"lEventNum", lEventNum.ToString}, _
                                        {"sTimeCorrect", sTimeCorrect}, _
                                        {"sStartReason", sStartReason}, _
                                        {"sStopReason", sStopReason}, _
                                        {"sCreator", sCreator}, _
                                        {"sGroupName", sGroupName}, _
                                        {"lRefFileNum", lRefFileNum}}
600:        Return arData
        Catch ex As Exception
            '-------------------------------------------------------------------------------
1430:       sbDebug.Append("Error line: " & Err.Erl).AppendLine()
1440:       sbDebug.Append(ex.ToString).AppendLine()
1450:       clsLog.Eventlog(sbDebug, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            '-------------------------------------------------------------------------------
1460:       With obj_lstview.Items
                ' Each line of the debug text becomes one list box entry, so the error is visible
                ' without the event log.
                For Each sLine As String In Split(sbDebug.ToString, vbLf)
1470:               .Add(sLine)
                Next
1480:
            End With
            ' After an error, callers receive Nothing instead of an array.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the measured values of the selected channels and returns one list entry per channel
    ''' and record. All records of one selected channel come before those of the next. A zero handle
    ''' makes this function open the file and close it again, also on error. Any other handle stays
    ''' open for the caller. Both filters compare against the 1-based channel number (channelNo + 1)
    ''' as a string, so an include array of {"1", "3"} picks the channels whose channelNo is 0 and
    ''' 2. When both arrays are given, the exclude pass runs last and rebuilds the selection from
    ''' scratch, so only the exclude filter takes effect. bDemoVersion defaults to True, and then
    ''' every fifth record (k = 0, 5, 10 ...) gets zero values, alarm status 0, the text "DEMO" in
    ''' its date and time fields and no dtDateTime. Callers that want all values must pass False.
    ''' Each record names its channel: the 1-based channel number as sChannelName, and the tag, tag
    ''' comment and unit.
    ''' </summary>
    Friend Function MXGetMeasDataEx(ByVal lhandle As Long, _
                                    ByVal sFileName As String, _
                                    ByRef sDate() As String, _
                                    ByRef sTime() As String, _
                                    ByRef sTimeEasy() As String, _
                                    ByRef sTimeMsec() As String, _
                                    Optional ByRef sIncludeChannel() As String = Nothing, _
                                    Optional ByRef sExcludeChannel() As String = Nothing, _
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        'fkt reads the measured values of the selected channels
        '-------------------------------------------------------------------------------
        Dim measValue As cls_ListMeasurementValues
        ' Declared outside the Try so the Catch can close a file that this method opened.
        Dim mxHandle As Integer
10:
20:     Dim dMeasDataList As New List(Of cls_ListMeasurementValues)
30:
40:
        ' The record time step is taken from channel 0's FIFO. interval * recordStep is read as
        ' milliseconds and split by its decimal digits: all but the last three give seconds and
        ' the last three give milliseconds. So 1500 gives 1 s and 500 ms, and 60000 gives 60 s and
        ' 0 ms. The product must be at least 1000. Below that the seconds part is empty or the
        ' length is negative, the conversion throws, and the Catch returns the list still empty.
        ' Each time key is the record's seconds with its milliseconds appended as three digits,
        ' so 1000000000 s and 250 ms give 1000000000250. dataNums is channel 0's dataNum, and
        ' every selected channel reads that many records.
        Try
50:         Dim i As Integer
60:         Dim k As Integer
70:         Dim shortChCount As Short
80:         Dim dataNums As Long
90:         Dim lSampleInterval As Integer
100:        Dim lFifoStartTime As Integer
110:        Dim sChIndex() As String, iDecPoint() As Integer, lChDataType() As Integer
120:        mxHandle = CInt(lhandle)
130:        If lhandle = 0 Then
                ' The opened handle replaces 0 in mxHandle for every call below.
                DllMXOpenReadFile(sFileName, mxHandle)
            End If
140:
150:        lSampleInterval = 0
160:
            'sample interval of the first channel
170:        DllMXGetFileChannelInfo(mxHandle, 0, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
180:        DllMXGetFileFifoHeader(mxHandle, unitNo, fifoNo, FIFOType, FIFOstatus, interval, recordStep, dataNum, lFifoStartTime, FIFOstartmsec, FIFOendTime, FIFOendmsec, FIFOchannelNum)
190:        lSampleInterval = CInt(interval * recordStep)
200:        dataNums = dataNum
            'define the ChArray
210:        ReDim sChIndex(0)
220:        ReDim iDecPoint(0)
230:        ReDim lChDataType(0)
240:        Dim arShChNo() As Integer
250:        Dim lChannelNum, lExtendedChNum, lCalculatedChNum As Integer
260:        Dim shortChNo As Integer
270:        Dim tmpIncludeExcludeChInArray As Integer
280:        tmpIncludeExcludeChInArray = -1
290:        Dim lStartTimeInSec, lStartTimeInMSec As Long
300:        Dim arlChannelList As List(Of String)
310:
            '***********************************************************
            'read all values in the selected Groups
            '***********************************************************
320:        DllMXGetFileHeader(mxHandle, fileType, fileStatus, dst, timezonesec, post, creator, GUID(0), FileNo, startReason, stopReason, startPCTime, endPCTime, startTime, startmsec, endTime, endmsec, timeChg, commentSize, channelNum, alarmPerCh, groupNum, dispChNumPerGroup, markNum, refGUID(0), refFileNum, unitNum)
330:        Select Case creator
                ' The header call just before this Select supplies channelNum, startTime and
                ' startmsec, which the selection and the record times below use.
                Case DllMX_MXFCREATOR_None
340:
                Case DllMX_MXFCREATOR_MX
350:
                Case DllMX_MXFCREATOR_STDLogger
360:
                Case DllMX_MXFCREATOR_EXTLogger
370:
                Case DllMX_MXFCREATOR_Composer
380:
                Case DllMX_MXFCREATOR_Viewer
390:
                Case DllMX_MXFCREATOR_MW
400:
                Case Else
410:
            End Select
420:        lChannelNum = channelNum
430:        lExtendedChNum = 0
440:        lCalculatedChNum = 0
450:        lStartTimeInSec = startTime
460:        lStartTimeInMSec = startmsec
470:
480:
            'no channel filter: select all channels for dataread
490:        If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
500:            For i = 0 To lExtendedChNum + lChannelNum + lCalculatedChNum - 1
510:                chIndex = i
520:                DllMXGetFileChannelInfo(mxHandle, chIndex, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
530:                shortChNo = channelNo + 1
540:                tmpIncludeExcludeChInArray = tmpIncludeExcludeChInArray + 1
550:                ReDim Preserve sChIndex(tmpIncludeExcludeChInArray)
560:                ReDim Preserve iDecPoint(tmpIncludeExcludeChInArray)
570:                ReDim Preserve lChDataType(tmpIncludeExcludeChInArray)
580:                ReDim Preserve arShChNo(tmpIncludeExcludeChInArray)
590:                arShChNo(tmpIncludeExcludeChInArray) = shortChNo
600:                sChIndex(tmpIncludeExcludeChInArray) = CStr(chIndex)
610:                lChDataType(tmpIncludeExcludeChInArray) = chType
620:                iDecPoint(tmpIncludeExcludeChInArray) = decimalPoint
630:
                Next
640:
            End If
            'select only the included channels
650:        If Not IsNothing(sIncludeChannel) Then
660:            tmpIncludeExcludeChInArray = -1
670:            arlChannelList = clsConvert.ConvArray2ListObject(sIncludeChannel)
680:            For i = 1 To lExtendedChNum + lChannelNum + lCalculatedChNum
690:                chIndex = i - 1
700:                DllMXGetFileChannelInfo(mxHandle, chIndex, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
710:                shortChNo = channelNo + 1
720:                If arlChannelList.Contains(shortChNo.ToString) Then
730:                    tmpIncludeExcludeChInArray = tmpIncludeExcludeChInArray + 1
740:                    ReDim Preserve sChIndex(tmpIncludeExcludeChInArray)
750:                    ReDim Preserve iDecPoint(tmpIncludeExcludeChInArray)
760:                    ReDim Preserve lChDataType(tmpIncludeExcludeChInArray)
770:                    ReDim Preserve arShChNo(tmpIncludeExcludeChInArray)
780:                    arShChNo(tmpIncludeExcludeChInArray) = shortChNo
790:                    sChIndex(tmpIncludeExcludeChInArray) = CStr(chIndex)
800:                    lChDataType(tmpIncludeExcludeChInArray) = chType
810:                    iDecPoint(tmpIncludeExcludeChInArray) = decimalPoint
820:
                    End If
830:
                Next
840:
            End If
            'select all channels which are not excluded
850:        If Not IsNothing(sExcludeChannel) Then
860:            tmpIncludeExcludeChInArray = -1
870:            arlChannelList = clsConvert.ConvArray2ListObject(sExcludeChannel)
880:            For i = 1 To lExtendedChNum + lChannelNum + lCalculatedChNum
890:                chIndex = i - 1
900:                DllMXGetFileChannelInfo(mxHandle, chIndex, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
910:                shortChNo = channelNo + 1
920:                If Not arlChannelList.Contains(shortChNo.ToString) Then
930:                    tmpIncludeExcludeChInArray = tmpIncludeExcludeChInArray + 1
940:                    ReDim Preserve sChIndex(tmpIncludeExcludeChInArray)
950:                    ReDim Preserve iDecPoint(tmpIncludeExcludeChInArray)
960:                    ReDim Preserve lChDataType(tmpIncludeExcludeChInArray)
970:                    ReDim Preserve arShChNo(tmpIncludeExcludeChInArray)
980:                    arShChNo(tmpIncludeExcludeChInArray) = shortChNo
990:                    sChIndex(tmpIncludeExcludeChInArray) = CStr(chIndex)
1000:                   lChDataType(tmpIncludeExcludeChInArray) = chType
1010:                   iDecPoint(tmpIncludeExcludeChInArray) = decimalPoint
1020:
                    End If
1030:
                Next
1040:
            End If
            'define ChDataTimes
1050:
1060:       Dim dataPCTime(dataNums) As MXInt64
1070:
1080:       Dim dataMXTime(dataNums) As Integer
1090:
1100:       Dim datamxmsec(dataNums) As Integer
1110:
1120:       Dim dataStatus(dataNums) As Short
1130:
1140:       Dim shortData(dataNums) As Short
1150:
1160:       Dim intData(dataNums) As Integer
1170:
1180:       Dim floatData(dataNums) As Single
1190:       Dim iAlarmStatus(dataNums) As Integer
1200:
1210:       Dim arlTimeInSec(dataNums) As Long
1220:
1230:       Dim arlTimeInMSec(dataNums) As Long
1240:
1250:       shortChCount = CShort(sChIndex.Length)
1260:       Dim dValueMin(dataNums) As Double
1270:       Dim dValueMax(dataNums) As Double
1280:
1290:
1300:       ReDim intData(dataNums)
1310:       ReDim sDate(dataNums)
1320:       ReDim sTime(dataNums)
1330:       ReDim sTimeEasy(dataNums)
1340:       ReDim sTimeMsec(dataNums)
1350:
1360:       Dim sDateTime(dataNums) As String
1370:
1380:
1390:
1400:
1410:
1420:
1430:
            'time step of the records in sec and msec
1440:       Dim lTimeInSecStep As Long = CLng(Left(lSampleInterval.ToString, lSampleInterval.ToString.Length - 3))
1450:       Dim lTimeInMSecStep As Long = CLng(Right(lSampleInterval.ToString, 3))
1460:       arlTimeInSec(0) = CLng(lStartTimeInSec.ToString & lStartTimeInMSec.ToString("000"))
1470:       arlTimeInMSec(0) = lStartTimeInMSec
1480:       Dim lRecordTimeInSec As Long = lStartTimeInSec
1490:       Dim lRecordTimeInMSec As Long = lStartTimeInMSec
1500:       Dim dtRecord As Date = DisplayTimeMX(CInt(lRecordTimeInSec), CInt(lRecordTimeInMSec))
1510:       sDate(0) = dtRecord.ToShortDateString
1520:       sTimeEasy(0) = dtRecord.ToLongTimeString
1521:       sDateTime(0) = sDate(0) & " " & sTimeEasy(0)
1530:       sTimeMsec(0) = lRecordTimeInMSec.ToString("000")
1540:       sTime(0) = sTimeEasy(0) & "." & lRecordTimeInMSec.ToString("000")
1550:       For i = 1 To dataNums - 1
1570:           lRecordTimeInSec = lRecordTimeInSec + lTimeInSecStep
1580:           lRecordTimeInMSec = lRecordTimeInMSec + lTimeInMSecStep
                ' With a 1500 ms step and a start at 999 ms, the next record reaches 1499 ms,
                ' which carries to 1 s more and 499 ms. Its time key then ends in "499".
                If lRecordTimeInMSec >= 1000 Then
                    lRecordTimeInSec = lRecordTimeInSec + 1
                    lRecordTimeInMSec = lRecordTimeInMSec - 1000
                End If
1560:           arlTimeInSec(i) = CLng(lRecordTimeInSec.ToString & lRecordTimeInMSec.ToString("000"))
1590:           dtRecord = DisplayTimeMX(CInt(lRecordTimeInSec), CInt(lRecordTimeInMSec))
1600:           sDate(i) = dtRecord.ToShortDateString
1610:           sTimeEasy(i) = dtRecord.ToLongTimeString
1620:           sDateTime(i) = sDate(i) & " " & sTimeEasy(i)
1630:           sTimeMsec(i) = lRecordTimeInMSec.ToString("000")
1640:           sTime(i) = sTimeEasy(i) & "." & lRecordTimeInMSec.ToString("000")
1650:           arlTimeInMSec(i) = lRecordTimeInMSec
1660:
            Next
1670:       Dim iDataType As Integer = 0
            'read the data of every selected channel
1680:       For i = 0 To shortChCount - 1
1690:           Dim shChIndex As Short = CShort(sChIndex(i))
1700:           DllMXGetFileChannelInfo(mxHandle, shChIndex, chType, channelNo, tagNo.Value, tagComment.Value, Unit.Value, unitNo, fifoNo, fifoChNo, decimalPoint, originMin, originMax, min, max, rangeMin, rangeMax)
1710:           If (lChDataType(i) And DllMX_MXCHTYPE_SizeMask) = DllMX_MXCHTYPE_Short Then
1720:               DllMXGetFileFifoShortData(mxHandle, unitNo, fifoNo, fifoChNo, CInt(dataNums), 0, dataPCTime(0), dataMXTime(0), datamxmsec(0), dataStatus(0), shortData(0))
1730:               iDataType = 0
1740:
                ElseIf (lChDataType(i) And DllMX_MXCHTYPE_SizeMask) = DllMX_MXCHTYPE_Long Then
1750:               If (lChDataType(i) And DllMX_MXCHTYPE_FloatMask) <> DllMX_MXCHTYPE_FloatMask Then
1760:                   DllMXGetFileFifoLongData(mxHandle, unitNo, fifoNo, fifoChNo, CInt(dataNums), 0, dataPCTime(0), dataMXTime(0), datamxmsec(0), dataStatus(0), intData(0))
1770:                   iDataType = 1
1780:
                    Else
1790:                   DllMXGetFileFifoFloatData(mxHandle, unitNo, fifoNo, fifoChNo, CInt(dataNums), 0, dataPCTime(0), dataMXTime(0), datamxmsec(0), dataStatus(0), floatData(0))
1800:                   iDataType = 2
1810:
                    End If
1820:
                End If
1830:           For k = 0 To dataNums - 1
2340:               measValue = New cls_ListMeasurementValues
1840:               Select Case iDataType
                        ' iDataType records which buffer the read filled: 0 for shortData, 1 for
                        ' intData and 2 for floatData. Float values are rounded to Integer with
                        ' CInt, ties to even, before AddDecimal, so 2.5 gives 2 and 3.5 gives 4.
                        ' ValueMin and ValueMax receive the same value.
                        Case 0
1850:                       dValueMin(k) = AddDecimal(shortData(k), iDecPoint(i))
1860:                       dValueMax(k) = AddDecimal(shortData(k), iDecPoint(i))
1870:
                        Case 1
1880:                       dValueMin(k) = AddDecimal(intData(k), iDecPoint(i))
1890:                       dValueMax(k) = AddDecimal(intData(k), iDecPoint(i))
1900:
                        Case 2
1910:                       dValueMin(k) = AddDecimal(CInt(floatData(k)), iDecPoint(i))
1920:                       dValueMax(k) = AddDecimal(CInt(floatData(k)), iDecPoint(i))
1930:
                    End Select
1940:               Select Case dataStatus(k)
                        Case 0
1950:
1960:
1970:
                        Case 1
1980:
1990:
2000:
                        Case 2
2010:
2020:
2030:
                        Case 3
2040:
2050:
2060:
                        Case 4
2070:
2080:
2090:
                        Case 5
2100:
2110:
2120:
                        Case 6
2130:
2140:
2150:
                        Case 7
2160:
2170:
2180:
                        Case 8
2190:
2200:
2210:
                        Case Else
2220:
2230:
                    End Select
2240:               iAlarmStatus(k) = dataStatus(k)
2250:               If bDemoVersion And k Mod 5 = 0 Then
2260:                   dValueMin(k) = 0
2270:                   dValueMax(k) = 0
2280:                   sDate(k) = "DEMO"
2290:                   sDateTime(k) = "DEMO"
2300:                   sTime(k) = "DEMO"
2310:                   sTimeEasy(k) = "DEMO"
2320:                   iAlarmStatus(k) = 0
2330:
                    End If
2350:               measValue.AlarmStatus = iAlarmStatus(k)
2360:               measValue.Channel = arShChNo(i)
2370:               measValue.ChannelIndex = shChIndex
2380:               measValue.ValueMin = dValueMin(k)
2390:               measValue.ValueMax = dValueMax(k)
2400:               measValue.DecPoint = iDecPoint(i)
2410:               measValue.lTimeInSec = arlTimeInSec(k)
2420:               measValue.lTimeInMSec = arlTimeInMSec(k)
2430:               measValue.sDate = sDate(k)
2440:               measValue.sDateTime = sDateTime(k)
3221:               If sDateTime(k) <> "DEMO" Then measValue.dtDateTime = DateTime.Parse(sDateTime(k))
2450:               measValue.sTime = sTime(k)
2460:               measValue.sTimeEasy = sTimeEasy(k)
2470:               measValue.sTimeMsec = sTimeMsec(k)
2480:               measValue.MeasurementIndex = k
                    ' The channel texts come from the DllMXGetFileChannelInfo call for this
                    ' channel at the top of the loop, so every record of the channel carries the
                    ' same tag, comment and unit.
                    measValue.sChannelName = arShChNo(i).ToString
                    measValue.sChannelTAG = fkt_StrFilter(tagNo.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    measValue.sChannelTAGComment = fkt_StrFilter(tagComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    measValue.sChannelUnit = fkt_StrFilter(Unit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
2490:               dMeasDataList.Add(measValue)
2500:
                Next
2510:
            Next
            'close handle
2520:       If lhandle = 0 Then
                ' Closed only when this method opened the file.
                DllMXCloseReadFile(mxHandle)
            End If
2530:
        Catch ex As Exception
2540:       If lhandle = 0 Then
                ' After an error, the list returned below holds the records that were added before
                ' the failure.
                DllMXCloseReadFile(mxHandle)
            End If
2550:       dy_sErrorMessage = "Error line: " & Err.Erl
2560:       clsLog.Eventlog("DllMXFileAccess.MXGetMeasDataEx", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
2570:
        End Try
2580:   Return dMeasDataList
    End Function

    ''' <summary>
    ''' Holds a 64-bit value as two Integers, low then high. It is passed ByRef to the native calls
    ''' for file numbers, PC times and serial numbers, and DllMXSerialToString turns one into text.
    ''' </summary>
    Public Structure MXInt64
        Public low As Integer
        Public high As Integer
    End Structure

End Module
