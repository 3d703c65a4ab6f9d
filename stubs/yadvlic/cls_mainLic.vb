''' <summary>
''' Stand-in for the licence check of the maker's library yadvlic, which is not to be had. It never
''' grants a licence: checklic refuses every name, program id and serial, and hands back no
''' encrypted serial, no option bits and no expiry date, so no key, setting or date passes.
''' </summary>
Public Class cls_mainLic

    ''' <summary>
    ''' Returns 1 (refused) for every call; 0 would mean a valid licence for sProgID.
    ''' </summary>
    Public Function checklic(ByVal sName As String, ByVal sProgID As String, ByVal sSerial As String,
                             ByRef sSerialCry As String, ByRef iOptions As Integer, ByRef sDate As String) As Integer
        sSerialCry = ""
        iOptions = 0
        sDate = ""
        Return 1
    End Function

End Class
