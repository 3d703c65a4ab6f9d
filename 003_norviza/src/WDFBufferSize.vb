Imports System.IO
Imports System.Text                'BOM

#Region "sub Constants for WDF file Format"

#Region "Constants"
''' <summary>
''' Buffer sizes, each a maximum length plus one: 17 for trace, bit and unit names, 33 for date
''' and time strings.
''' </summary>
Friend Enum WDFBufferSize
    '''<summary>Max trace name + 1</summary>
    MAX_WDF_TRACE_NAME = 16 + 1
    ''' <summary>Max bit name + 1</summary>
    MAX_WDF_BIT_NAME = 16 + 1
    ''' <summary>Max V unit name + 1</summary>
    MAX_WDF_V_UNIT = 16 + 1
    ''' <summary>Max H unit name + 1</summary>
    MAX_WDF_H_UNIT = 16 + 1
    ''' <summary>Max date length in YYYY/MM/DD format + 1</summary>
    MAX_WDF_DATE = 32 + 1
    ''' <summary>Max time length in HH:MM:SS format + 1</summary>
    MAX_WDF_TIME = 32 + 1
End Enum

#End Region

#End Region
