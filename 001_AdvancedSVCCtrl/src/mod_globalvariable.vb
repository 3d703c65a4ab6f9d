Module mod_globalvariable

    Public clsLog As New cls_LogEvents
    Public clsFU As New cls_FileUtilities
    Public clsOS As New cls_OS

    Public dy_sErrorMessage As String = ""

    ''' <summary>
    ''' The wmic call of fkt_RestartService is filled in here and handed to ShellAndWait.
    ''' </summary>
    Public mtShellAndWait As modShellAndWait.udtShellAndWait

    Public gl_bAdmin As Boolean
    Public gl_bDebug As Boolean
    Public gl_sLocalPCName As String = ""
    Public gl_sExeVersion As String = ""
    Public gl_sPathApplication As String = ""
    ''' <summary>
    ''' Data folder of the program, ending in a backslash: the saved service account is kept there.
    ''' </summary>
    Public gl_sPathAllUserApplication As String = ""

    ''' <summary>
    ''' Service account saved with fkt_ServiceUserSave.
    ''' </summary>
    Public gl_sUsername As String = ""
    ''' <summary>
    ''' Account the user typed into frm_username, set when the dialog closes with OK.
    ''' </summary>
    Public gl_sFormUsername As String = ""
    Public gl_sFormPasswort As String = ""

    ''' <summary>
    ''' Values of the command line, read by ProcessCommandArgs. They start as "" because the
    ''' callers read them without a check for Nothing.
    ''' </summary>
    Public gl_sCommandServiceName As String = ""
    Public gl_sCommandRemotePC As String = ""
    Public gl_sCommandUsername As String = ""
    Public gl_sCommandPasswort As String = ""
    Public gl_sCommandPathExeName As String = ""
    Public gl_sCommandCreatePath As String = ""
    Public gl_bCommandDebug As Boolean
    Public gl_bCommandInstall As Boolean
    Public gl_bCommandUnInstall As Boolean
    Public gl_bCommandSTOP As Boolean
    Public gl_bCommandSTARTSVC As Boolean
    Public gl_bCommandRestart As Boolean
    Public gl_bCommandCreateSystemDesktop As Boolean

End Module
