''' <summary>
''' Indexes into a "key€value" entry of clsFU.INIReadAllSection for the [Projects] section: the
''' project name is the key, its active number the value.
''' </summary>
Public Enum CONST_ListEnumProjectList
    Project = 0
    Active = 1
End Enum

''' <summary>
''' One project as fkt_scanloadSettings reads it from its INI section. iThreadID is the index of its
''' scan thread in ThreadsFileScanner, -1 while it has none.
''' </summary>
Public Class cls_ListScanRoutineData
    Public sProjectName As String
    Public bProjectActive As Boolean
    Public sSourcepath As String
    Public iIntervalIndex As Integer
    Public iWeekday As Integer
    Public iHour As Integer
    Public iMinute As Integer
    Public sFormatfile As String
    Public iBinfilemodus As Integer
    Public iScanOnlyLastXHour As Integer
    Public iThreadID As Integer = -1
End Class

''' <summary>
''' One queued file: the converter call (sExeFile with sExeParameter) for sFilename, the bare file
''' name, and its failed runs so far.
''' </summary>
Public Class cls_ListConvertFileStack
    Public sProjectName As String
    Public sFilename As String
    Public sExeFile As String
    Public sExeParameter As String
    Public iThreadID As Integer = -1
    Public iErrorCount As Integer
End Class
