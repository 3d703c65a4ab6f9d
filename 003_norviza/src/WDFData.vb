Imports System.IO
Imports System.Text                'BOM
Imports System.Runtime.InteropServices

#Region "sub Constants for WDF file Format"

''' <summary>
''' One value per trace. As a Structure it is copied on assignment, so editing a copy taken from
''' an array leaves the array element unchanged. The eight logic bit names cover bits 0 to 7.
''' </summary>
Friend Structure DL850Channel
    Public iBlockNo As UShort
    Public sTraceName As String
    Public sTraceBlockDataType As String
    Public dTraceVResolution As Double
    Public dTraceHResolution As Double
    Public lBlockSize As Long
    Public sTraceDate As String
    Public sTraceTime As String
    Public sTraceVUnit As String
    Public sTraceHUnit As String
    Public dTraceVIllegalData As Double
    Public dTraceHOffset As Double
    Public dTraceVOffset As Double
    Public sLogicBitName0 As String
    Public sLogicBitName1 As String
    Public sLogicBitName2 As String
    Public sLogicBitName3 As String
    Public sLogicBitName4 As String
    Public sLogicBitName5 As String
    Public sLogicBitName6 As String
    Public sLogicBitName7 As String
End Structure

''' <summary>
''' Access parameters
''' </summary>
''' <remarks>
''' Correspond to WDFAccessParam.
''' </remarks>
<StructLayout(LayoutKind.Sequential)>
Friend Structure WDFAccessParam64                                   'when pointer IntPtr is used
    ''' <summary>Version</summary>
    Friend version As UInteger          '    UInt32 version;
    ''' <summary>The number of the trace</summary>
    Friend trace As UInteger        '    UInt32 trace;
    ''' <summary>The number of the block</summary>
    Friend block As UInteger        '    UInt32 block;
    ''' <summary>data index at reading start (0 indicates start of data)</summary>
    Friend start As Long        '    Int64 start;
    ''' <summary>The maximum number of reading data</summary>
    Friend count As Long        '    Int64 count;
    ''' <summary>The sampling rate (0 indicates no resampling)</summary>
    Friend ppRate As Long         ' neu 46      'keine indirekten Pointer arithmatik notwendig
    ''' <summary>Type of the waveform device</summary>
    Friend waveType As Integer        '    WDFWaveTypeKind waveType;
    ''' <summary>The type of data to read</summary>
    Friend dataType As Integer         '    WDFDataTypeKind dataType;
    ''' <summary>Pointer to the number of outputs</summary>
    Friend cntOut As Long        '    Int64* cntOut;
    ''' <summary>Pointer to the destination data buffer</summary>
    Friend dst As Object        '     void* dst;
    ''' <summary>Bit rotation (wdfRotate/wdfNotRotate)</summary>
    Friend box As Integer          '    WDFBitRotationKind box;
    ''' <summary>The compression mode at reading</summary>
    Friend compMode As Integer
    ''' <summary>For padding</summary>
    Friend rsv1 As Integer        '    UInt32 rsv1;
    ''' <summary>
    ''' With LayoutKind.Sequential fields keep declaration order, so adding, removing or
    ''' reordering any field, these reserved ones included, moves every later offset.
    ''' </summary>
    Friend rsv2 As Integer
    Friend rsv3 As Integer
    Friend rsv4 As Integer
End Structure

''' <summary>
''' Default values for WDFAccessParam64: version 1, ppRate &amp;H20000 = 131072, and waveType,
''' dataType and compMode 0.
''' </summary>
Friend Enum WDFAccessParamDefault
    ' //////////////////////////////////////////////////////////////////////////
    ' /* Constants for WdfAccessParam */
    ' //////////////////////////////////////////////////////////////////////////
    ''' <summary>Version</summary>
    WDF_DEFAULT_ACSPRM64_VERSION = 1
    ''' <summary>The sampling rate (0 indicates no resampling)</summary>
    WDF_DEFAULT_ACSPRM64_PPRATE = &H20000UL
    ''' <summary>Type of the waveform device</summary>
    WDF_DEFAULT_ACSPRM64_WAVETYPE = 0
    ''' <summary>The type of data to read</summary>
    WDF_DEFAULT_ACSPRM64_DATATYPE = 0
    ''' <summary>The compression mode at reading</summary>
    WDF_DEFAULT_ACSPRM64_COMPMODE = 0
End Enum


#End Region
