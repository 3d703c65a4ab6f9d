''' <summary>
''' Facts about the operating system.
''' </summary>
Public Class cls_OS

    Public ReadOnly Property Is64BitOS As Boolean
        Get
            Return Environment.Is64BitOperatingSystem
        End Get
    End Property

End Class
