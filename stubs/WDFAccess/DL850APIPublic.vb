Imports System.Text

' Stand-in for DL850APIPublic, the recorder maker's access API for DL850 WDF files (not to be had):
' only the members that norviza calls, with the argument types of those calls. They answer from a
' made-up recording through the native half of this stand-in, stubs/native/WDFAccess.c (what each
' reads from the recording is described there). Each returns a WDF result code, 0 for success.
Public Class DL850APIPublic

    Public Declare Function WdfOpenFileEx Lib "WDFAccess" (ByRef handle As IntPtr, ByVal fileName As String, ByVal mode As Integer) As Integer
    Public Declare Function WdfCloseFile Lib "WDFAccess" (ByVal handle As IntPtr) As Integer
    Public Declare Function WdfGetTraceNumber Lib "WDFAccess" (ByVal handle As IntPtr, ByRef count As UShort) As Integer
    Public Declare Function WdfGetTraceName Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal name As StringBuilder) As Integer
    Public Declare Function WdfGetTraceBlockNumber Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByRef count As UShort) As Integer
    Public Declare Function WdfGetVDataType Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef dataType As Integer) As Integer
    Public Declare Function WdfGetLogicBitName Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal bit As Integer, ByVal name As StringBuilder) As Integer
    Public Declare Function WdfGetVUnit Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByVal unit As StringBuilder) As Integer
    Public Declare Function WdfGetHUnit Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByVal unit As StringBuilder) As Integer
    Public Declare Function WdfGetVOffset Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef value As Double) As Integer
    Public Declare Function WdfGetVResolution Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef value As Double) As Integer
    Public Declare Function WdfGetHResolution Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef value As Double) As Integer
    Public Declare Function WdfGetVIllegalData Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef value As Double) As Integer
    Public Declare Function WdfGetHOffset Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef value As Double) As Integer
    Public Declare Function WdfGetDate Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByVal [date] As StringBuilder) As Integer
    Public Declare Function WdfGetTime Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByVal time As StringBuilder) As Integer
    Public Declare Function WdfGetBlockSize64 Lib "WDFAccess" (ByVal handle As IntPtr, ByVal trace As UShort, ByVal block As UShort, ByRef size As Long) As Integer

End Class
