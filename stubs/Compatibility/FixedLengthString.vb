' Stand-in for VB6.FixedLengthString of Microsoft.VisualBasic.Compatibility (not to be had on
' this machine): a string of a fixed length, padded with spaces or cut to that length.
Namespace VB6

    Public Class FixedLengthString

        Private ReadOnly m_iLength As Integer
        Private m_sValue As String

        Public Sub New(ByVal MaxChars As Integer)
            m_iLength = MaxChars
            m_sValue = New String(" "c, MaxChars)
        End Sub

        Public Property Value As String
            Get
                Return m_sValue
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                If value.Length > m_iLength Then value = value.Substring(0, m_iLength)
                m_sValue = value.PadRight(m_iLength)
            End Set
        End Property

    End Class

End Namespace
