''' <summary>
''' Conversions the readers share (instance clsConvert in mod_globalvariable).
''' </summary>
Public Class cls_convert

    ''' <summary>
    ''' The channel names of an include or exclude selection as a list, in their order, for
    ''' Contains tests.
    ''' </summary>
    Public Function ConvArray2ListObject(ByVal arr As String()) As List(Of String)
        Return New List(Of String)(arr)
    End Function

    ''' <summary>
    ''' Seconds from 1970-01-01 00:00:00 to dt, taking dt as it stands (no time zone shift).
    ''' </summary>
    Public Shared Function DateTimeToUnixTimestamp(ByVal dt As DateTime) As Integer
        Return CInt((dt - New DateTime(1970, 1, 1)).Ticks \ TimeSpan.TicksPerSecond)
    End Function

End Class
