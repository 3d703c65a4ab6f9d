Imports System.Reflection

''' <summary>
''' Facts about the running program: the entry assembly, or this assembly when a host without one
''' loads it.
''' </summary>
Public Class cls_ThisApp

    Private ReadOnly m_sLocation As String = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly()).Location

    ''' <summary>Folder of the program, without a trailing separator.</summary>
    Public ReadOnly Property AppPath As String
        Get
            Return IO.Path.GetDirectoryName(m_sLocation)
        End Get
    End Property

    ''' <summary>File name of the program, e.g. "AdvancedSVCCtrl.exe".</summary>
    Public ReadOnly Property ExeName As String
        Get
            Return IO.Path.GetFileName(m_sLocation)
        End Get
    End Property

    ''' <summary>Program name: the file name without its extension.</summary>
    Public ReadOnly Property PrgName As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(m_sLocation)
        End Get
    End Property

    Public ReadOnly Property ExeVersion As String
        Get
            Return FileVersionInfo.GetVersionInfo(m_sLocation).FileVersion
        End Get
    End Property

    Public ReadOnly Property LocalPCName As String
        Get
            Return Environment.MachineName
        End Get
    End Property

End Class
