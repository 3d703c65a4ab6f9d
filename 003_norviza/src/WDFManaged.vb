Imports System.IO
Imports System.Text                'BOM


#Region "sub Constants for WDF file Format"

#Region "Constants"

''' <summary>
''' Values are not contiguous (16, 17, 20). Any other number cast to this type is still
''' accepted, so check with [Enum].IsDefined where needed.
''' </summary>
Friend Enum WDFVDataType
    ''' <summary>Unsigned 16bit integer</summary>
    wdfDataTypeUINT16 = 16
    ''' <summary>Signed 16bit integer</summary>
    wdfDataTypeSINT16 = 17
    ''' <summary>LOGIC 16bit integer</summary>
    wdfDataTypeLOGIC16 = 20
End Enum

''' <summary>
''' The WDF data types by the names the DL850 reader compares WdfGetVDataType's answer with.
''' </summary>
Friend Enum DataType
    DataTypeUINT16 = WDFVDataType.wdfDataTypeUINT16
    DataTypeSINT16 = WDFVDataType.wdfDataTypeSINT16
    DataTypeLOGIC16 = WDFVDataType.wdfDataTypeLOGIC16
End Enum

''' <summary>
''' wdfOpenModeNormal is 0, the value an unassigned field of this type holds.
''' </summary>
Friend Enum WDFOpenModeKind
    ''' <summary>Normal</summary>
    wdfOpenModeNormal = 0
    ''' <summary>Dual Capture</summary>
    wdfOpenModeDualCapture = 1
End Enum

''' <summary>
''' Success is 0 while failures are both -1 and positive codes, so test for not equal to WDF_OK
''' rather than for a sign.
''' </summary>
Friend Enum WDFResultKind

    ' //////////////////////////////////////////////////////////////////////////
    ' /* Error handling */
    ' //////////////////////////////////////////////////////////////////////////
    ''' <summary>Success</summary>
    WDF_OK = 0
    ''' <summary>General error</summary>
    WDF_ERR = 1000
    ''' <summary>General error (2)</summary>
    WDF_ERR_Error = -1
    ''' <summary>Invalid handle</summary>
    WDF_ERR_InvalidHandle = 1
    ''' <summary>Invalid parameter</summary>
    WDF_ERR_InvalidParameter = 2
    ''' <summary>Open error</summary>
    WDF_ERR_Open = 100
    ''' <summary>Memory allocation error</summary>
    WDF_ERR_Alloc = 101
    ''' <summary>File access error</summary>
    WDF_ERR_FileAccess = 102
    ''' <summary>Specified file is not dual capture file(except the case when dual capture is cheked)</summary>
    WDF_ERR_NotDualCap = 105
    ''' <summary>Unknown version</summary>
    WDF_ERR_UnknownVersion = 200
    ''' <summary>Unknown format</summary>
    WDF_ERR_UnknownFormat = 201
    ''' <summary>Parameter is out of boundary</summary>
    WDF_ERR_ParamBoundary = 300
    ''' <summary>Invalid data value</summary>
    WDF_ERR_DataValue = 901
    ''' <summary>Can not read data type</summary>
    WDF_ERR_CantReadDataType = 902
End Enum

#End Region

#End Region
