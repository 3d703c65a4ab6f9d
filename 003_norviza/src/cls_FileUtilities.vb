Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

#Region "cls_FileUtilities"

Public Class cls_FileUtilities
    ''' <summary>
    ''' Virtual-key code of the Ctrl key, read by IsControlPressed through GetKeyState.
    ''' </summary>
    Private Const VK_CONTROL As Integer = &H11

    ''' <summary>
    ''' Separator that INIReadAllSection puts between a key (or upper-cased section name) and the
    ''' rest of the line in each entry it returns; GetSelection splits on it again.
    ''' </summary>
    Private Const SplitChar As String = "€"
    Private Const AssignChar As String = "="
    ''' <summary>
    ''' An INI line counts as a section header only when it both starts with SelectionStart and ends
    ''' with SelectionEnd, as IsSelection checks.
    ''' </summary>
    Private Const SelectionStart As String = "["
    Private Const SelectionEnd As String = "]"
    Private mFilename As String

    ''' <summary>
    ''' Passing a window handle here stops that window from redrawing; passing 0 lets it redraw
    ''' again.
    ''' </summary>
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer


#Region "Win API decalaration"

    ''' <summary>
    ''' ShellExecuteA takes ANSI strings, so the String arguments are marshalled to the system code
    ''' page.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, _
ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, _
ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' These kernel32 calls fill a caller-supplied string buffer and end the text with a null
    ''' character; every wrapper below cuts the buffer at that null with StripTerminator.
    ''' </summary>
    Private Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, ByVal wUnique As Integer, ByVal lpTempFilename As String) As Integer
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Private Declare Function GetLongPathName Lib "kernel32" Alias "GetLongPathNameA" (ByVal lpszShortPath As String, ByVal lpszLongPath As String, ByVal cchBuffer As Integer) As Integer
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer
    ''' <summary>
    ''' The sound is passed as a raw pointer so PlayResourceWav can play a WAV image held in a
    ''' pinned byte array rather than a file name.
    ''' </summary>
    Private Declare Function PlaySound Lib "winmm.dll" Alias "PlaySound" (ByVal pszSound As IntPtr, ByVal hMod As IntPtr, ByVal fdwSound As Integer) As Boolean
    ''' <summary>
    ''' The returned Short has its high bit set while the key is down, which makes the value
    ''' negative.
    ''' </summary>
    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short


    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
                        (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
                         ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
                        (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, _
                        ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' This maps to WritePrivateProfileStringA under another name; passing 0 for both the key and
    ''' value pointers sends null for each, and in Win32 a null key name deletes the entire section.
    ''' </summary>
    Private Declare Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" _
                        (ByVal Section As String, ByVal NoKey As Int32, ByVal NoSetting As Int32, ByVal FileName As String) As Int32

#End Region

#Region "WIN API CONST"
    ''' <summary>
    ''' ListView messages are numbered from LVM_FIRST, so LVM_FINDITEM is &amp;H100D and
    ''' LVM_GETCOUNTPERPAGE is &amp;H1028.
    ''' </summary>
    Private Const LVM_FIRST As Integer = &H1000
    Private Const LVM_GETCOUNTPERPAGE As Integer = (LVM_FIRST + 40)
    Private Const LVM_FINDITEM As Integer = (LVM_FIRST + 13)
    ''' <summary>
    ''' LVFI_PARTIAL matches items whose text begins with the search string; LVFI_STRING needs the
    ''' full item text to match.
    ''' </summary>
    Private Const LVFI_PARTIAL As Integer = &H8
    Private Const LVFI_STRING As Integer = &H2
    Private Const TVHT_ONITEMICON As Integer = &H2
    Private Const TVHT_ONITEMLABEL As Integer = &H4
    Private Const TVHT_ONITEMSTATEICON As Integer = &H40
    ''' <summary>
    ''' A hit on the icon, the label or the state icon counts as a hit on the node; a hit on
    ''' indentation or on blank space to the right does not.
    ''' </summary>
    Private Const TVHT_ONITEM As Integer = (TVHT_ONITEMICON Or TVHT_ONITEMLABEL Or TVHT_ONITEMSTATEICON)
    Private Const TV_FIRST As Integer = &H1100
    Private Const TVM_HITTEST As Integer = (TV_FIRST + 17)

#End Region

#Region "Win API Structures"

    ''' <summary>
    ''' The layouts of these structures must match the Win32 POINT, TVHITTESTINFO and LVFINDINFO
    ''' layouts, because SendMessage passes them to the control by reference.
    ''' </summary>
    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private Structure TVHITTESTINFO
        Dim pt As POINTAPI
        Dim flags As Integer
        Dim hItem As IntPtr
    End Structure

    Public Structure LVFINDINFO
        Dim flags As Integer
        Dim psz As String
        Dim lParam As Integer
        ''' <summary>
        ''' System.Drawing.Point holds two Integers, so it has the same layout as the Win32 POINT in
        ''' this position.
        ''' </summary>
        Dim pt As Point
        Dim vkDirection As Integer
    End Structure

#End Region

#Region "Win API Declarations"

    ''' <summary>
    ''' The three overloads differ only in the lParam type; VB picks one by the argument passed, and
    ''' only the tree-view one returns an item handle as IntPtr.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As LVFINDINFO) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TVHITTESTINFO) As IntPtr

#End Region

    ''' <summary>
    ''' Filled anew by each INIReadAllSection call and returned to the caller as the same object, so
    ''' a list from an earlier call keeps its own contents after a later call.
    ''' </summary>
    Private IniData As List(Of String)
    ''' <summary>
    ''' Shared by all instances, so it holds the buffer of the sound started most recently,
    ''' whichever instance started it.
    ''' </summary>
    Private Shared wavPin As System.Runtime.InteropServices.GCHandle

    ''' <summary>
    ''' Any failure, such as a missing file or a denied open, is swallowed and gives an empty
    ''' string, so "" can mean either an empty file or a read error. File.OpenText reads the file as
    ''' UTF-8.
    ''' </summary>
    Public Function OneGulp(ByVal mFile As String) As String
        Dim reader As StreamReader
        Dim content As String
        reader = Nothing
        content = ""
        Try
            reader = File.OpenText(mFile)
            content = reader.ReadToEnd()
        Catch ex As Exception
        Finally
            ' The reader is still Nothing when OpenText itself threw, so the check avoids a second
            ' exception in Finally.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
        Return content
    End Function

    Public Sub FileSave(ByVal mFile As String, ByVal mBytes() As Byte)
        ' The old file is removed first because FileMode.OpenOrCreate does not truncate; writing
        ' shorter data over an existing file would otherwise leave its old trailing bytes. The old
        ' copy goes to the Recycle Bin.
        If FileExists(mFile) Then
            DeleteFile(mFile, True)
        End If
        Dim fs As New FileStream(mFile, FileMode.OpenOrCreate)
        Dim writer As New BinaryWriter(fs)
        writer.Write(mBytes)
        writer.Close()
        fs.Close()
    End Sub

    ''' <summary>
    ''' Same delete-then-create order as the byte overload; StreamWriter on a bare stream writes
    ''' UTF-8 without a byte-order mark.
    ''' </summary>
    Public Sub FileSave(ByVal mFile As String, ByVal mText As String)
        If FileExists(mFile) Then
            DeleteFile(mFile, True)
        End If
        Dim fs As New FileStream(mFile, FileMode.OpenOrCreate)
        Dim writer As New StreamWriter(fs)
        writer.Write(mText)
        writer.Flush()
        writer.Close()
        fs.Close()
    End Sub

    Public Sub FileAppend(ByVal mFile As String, ByVal mText As String)
        ' A missing file is created through FileSave, so the first append and a plain save give
        ' the same file.
        If Not FileExists(mFile) Then
            FileSave(mFile, mText)
            Exit Sub
        End If
        Dim fs As New FileStream(mFile, FileMode.Append)
        Dim writer As New StreamWriter(fs)
        writer.BaseStream.Seek(0, SeekOrigin.End)
        writer.Write(mText)
        writer.Flush()
        writer.Close()
        fs.Close()
    End Sub

    ''' <summary>
    ''' line counts from 1; a negative value counts back from the end with one extra step, so for
    ''' "a\r\nb\r\n" the split gives "a","b","" and -1 returns "b". Zero, an out-of-range index or a
    ''' read error returns "".
    ''' </summary>
    Public Function ReadLine(ByVal mfile As String, ByVal line As Integer) As String
        Try
            ' CrLf comes first among the separators, so "\r\n" splits as one line break rather
            ' than leaving an empty line between Cr and Lf.
            Dim lines() As String = My.Computer.FileSystem.ReadAllText(mfile, Encoding.Default).Split({ControlChars.CrLf, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.None)
            If line > 0 Then
                Return lines(line - 1)
            End If
            If line < 0 Then
                Return lines(lines.Length + line - 1)
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function SearchInFile(ByVal mFile As String, ByVal sSearchText As String) As Boolean
        ' Culture-sensitive, case-sensitive search over the whole file text; a missing or
        ' unreadable file throws to the caller, unlike OneGulp.
        If File.ReadAllText(mFile).IndexOf(sSearchText) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FileExists(ByVal mPath As String) As Boolean
        Return File.Exists(mPath)
    End Function

    Public Function GetFileExtension(ByVal mPath As String) As String
        Dim info As FileInfo = My.Computer.FileSystem.GetFileInfo(mPath)
        ' Only the last extension is kept, without its dot: "a.tar.gz" gives "gz", and a name with
        ' no extension gives "".
        Return info.Extension.TrimStart("."c)
    End Function

    ''' <summary>
    ''' True when the file can be opened for sole use, i.e. no other process holds it open.
    ''' </summary>
    Public Function FileNotInUse(ByVal mPath As String) As Boolean
        ' FileShare.None fails while any other handle is open on the file; a missing file also
        ' throws here, so it too returns False.
        Try
            Using stream As New FileStream(mPath, FileMode.Open, FileAccess.Read, FileShare.None)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function FolderExists(ByVal mPath As String) As Boolean
        Return Directory.Exists(mPath)
    End Function

    ''' <summary>
    ''' CreateDirectory also makes any missing parent folders. The return value re-checks the disk,
    ''' and errors such as an invalid path or a denied create throw to the caller.
    ''' </summary>
    Public Function CreatePath(ByVal mPath As String) As Boolean
        If Not Directory.Exists(mPath) Then
            Directory.CreateDirectory(mPath)
        End If
        Return Directory.Exists(mPath)
    End Function

    ''' <summary>
    ''' Finds a free file name by numbering from 1: if "C:\a\report.txt" exists, it tries
    ''' "C:\a\report(1).txt", then "report(2).txt" and so on, and returns the first name not on
    ''' disk. A free path comes back unchanged.
    ''' </summary>
    Public Function SafeFileName(ByVal mPath As String) As String
        If FileExists(mPath) Then
            Dim folder As String = AddBackSlash(GetPathOnly(mPath, True))
            Dim extension As String = ExtOnly(mPath)
            Dim baseName As String = GetFileNameOnly(mPath, False)
            Dim counter As Integer = 1
            Dim candidate As String = folder & baseName & "(" & counter & ")" & extension
            Do While FileExists(candidate)
                counter = counter + 1
                candidate = folder & baseName & "(" & counter & ")" & extension
            Loop
            Return candidate
        Else
            Return mPath
        End If
    End Function

    ''' <summary>
    ''' Like SafeFileName but the counter follows a space and nothing is appended after it:
    ''' "C:\a\Data" becomes "C:\a\Data (1)", then "Data (2)".
    ''' </summary>
    Public Function SafeFolderName(ByVal mPath As String) As String
        If FolderExists(mPath) Then
            Dim parent As String = AddBackSlash(GetPathOnly(mPath, True))
            Dim folderName As String = GetFileNameOnly(mPath, False)
            Dim counter As Integer = 1
            Dim candidate As String = parent & folderName & " (" & counter & ")"
            Do While FolderExists(candidate)
                counter = counter + 1
                candidate = parent & folderName & " (" & counter & ")"
            Loop
            Return candidate
        Else
            Return mPath
        End If
    End Function

    Public Function GetSpecialFolder(ByVal mFolder As Environment.SpecialFolder) As String
        Return Environment.GetFolderPath(mFolder)
    End Function

    Public Function GetWindowsFolder(Optional ByVal LongPath As Boolean = False) As String
        ' A 200-character buffer is handed to the API; whatever follows the null the API writes is
        ' cut off by StripTerminator, and then any trailing backslash is dropped.
        Dim buffer As New String(" "c, 200)
        GetWindowsDirectory(buffer, 200)
        If LongPath Then
            Return RemoveBackSlash(GetLongPath(StripTerminator(buffer)))
        Else
            Return RemoveBackSlash(StripTerminator(buffer))
        End If
    End Function

    Public Function GetSystemFolder(Optional ByVal LongPath As Boolean = False) As String
        Dim buffer As New String(" "c, 200)
        GetSystemDirectory(buffer, 200)
        If LongPath Then
            Return RemoveBackSlash(GetLongPath(StripTerminator(buffer)))
        Else
            Return RemoveBackSlash(StripTerminator(buffer))
        End If
    End Function

    Public Function GetTempFolder(Optional ByVal LongPath As Boolean = False) As String
        If LongPath Then
            ' Path.GetTempPath ends with a backslash, which RemoveBackSlash removes, so callers
            ' get no trailing separator in either branch.
            Return RemoveBackSlash(GetLongPath(Path.GetTempPath()))
        Else
            Return RemoveBackSlash(Path.GetTempPath())
        End If
    End Function

    ''' <summary>
    ''' With wUnique 0, GetTempFileName both chooses a unique name and creates the empty file on
    ''' disk, so the returned path already exists. Win32 uses at most the first three characters of
    ''' the prefix.
    ''' </summary>
    Public Function GetTempFile(Optional ByVal mPrefix As String = "Lanrevo", Optional ByVal AlternateTempPath As String = "") As String
        Dim buffer As New String(" "c, 255)
        If AlternateTempPath = "" Then
            AlternateTempPath = GetTempFolder(False)
        End If
        GetTempFileName(AlternateTempPath, mPrefix, 0, buffer)
        Return StripTerminator(buffer)
    End Function

    Public Function GetShortPath(ByVal LongPath As String) As String
        ' The buffer holds one character more than the long path, leaving room for its null
        ' terminator.
        Dim shortPath As New String(ControlChars.NullChar, LongPath.Length + 1)
        GetShortPathName(LongPath, shortPath, LongPath.Length + 1)
        Return StripTerminator(shortPath)
    End Function

    Public Function GetLongPath(ByVal sShortFilename As String) As String
        ' The 1024-character buffer caps how long the expanded path can be; its size is passed so
        ' the API will not write past it.
        Dim longPathBuffer As New String(" "c, 1024)
        GetLongPathName(sShortFilename, longPathBuffer, longPathBuffer.Length)
        Return StripTerminator(longPathBuffer)
    End Function

    ''' <summary>
    ''' For "C:\a\b.txt", True gives "b.txt" and False gives "b".
    ''' </summary>
    Public Function GetFileNameOnly(ByVal mPath As String, Optional ByVal WithExtension As Boolean = True) As String
        Dim result As String = mPath
        If WithExtension Then
            result = Path.GetFileName(mPath)
        Else
            result = Path.GetFileNameWithoutExtension(mPath)
        End If
        Return result
    End Function

    ''' <summary>
    ''' For "C:\a\b.txt", True gives "C:\a\" and False gives "C:\a".
    ''' </summary>
    Public Function GetPathOnly(ByVal mPath As String, Optional ByVal WithBackslash As Boolean = True) As String
        Dim result As String = mPath
        If WithBackslash Then
            result = AddBackSlash(Path.GetDirectoryName(mPath))
        Else
            result = RemoveBackSlash(Path.GetDirectoryName(mPath))
        End If
        Return result
    End Function

    Public Function FileOnly(ByVal mPath As String, Optional ByVal WithoutExtension As Boolean = False) As String
        Dim result As String = mPath
        If WithoutExtension Then
            result = Path.GetFileNameWithoutExtension(mPath)
        Else
            result = Path.GetFileName(mPath)
        End If
        Return result
    End Function

    Public Function PathOnly(ByVal mPath As String) As String
        Return Path.GetDirectoryName(mPath)
    End Function

    Public Function FolderNameOnly(ByVal mPath As String) As String
        ' Takes the name of the last folder in the path: "C:\a\b\c.txt" gives "b".
        Return FileOnly(Path.GetDirectoryName(mPath), False)
    End Function

    ''' <summary>
    ''' Adds at most one backslash, so calling it twice on the same path changes nothing the second
    ''' time.
    ''' </summary>
    Public Function AddBackSlash(ByVal mPath As String) As String
        If mPath.EndsWith("\") Then
            Return mPath
        Else
            Return mPath & "\"
        End If
    End Function

    Public Function RemoveBackSlash(ByVal mPath As String) As String
        If mPath.EndsWith("\") Then
            Return mPath.Remove(mPath.Length - 1, 1)
        Else
            Return mPath
        End If
    End Function

    ''' <summary>
    ''' "C:\a\b.txt" gives ".txt", or "txt" with WithoutDot; a name without an extension gives "".
    ''' </summary>
    Public Function ExtOnly(ByVal mPath As String, Optional ByVal WithoutDot As Boolean = False) As String
        Dim result As String = ""
        result = Path.GetExtension(mPath)
        If WithoutDot Then
            result = result.TrimStart("."c)
        End If
        Return result
    End Function

    Public Function ChangeExt(ByVal mPath As String, Optional ByVal NewExt As String = "") As String
        Return Path.ChangeExtension(mPath, NewExt)
    End Function

    Public Function CleanFilename(ByVal sFilename As String, Optional ByVal sChar As String = "") As String
        ' Each of \ / : ? * ^ " < > | is replaced by sChar, which by default removes it:
        ' "a:b?.txt" becomes "ab.txt".
        Return Regex.Replace(sFilename, "[\\/:?*^""<>|]", sChar)
    End Function

    Public Function CopyFile(ByVal source As String, ByVal dest As String) As Boolean
        Try
            ' Overwrite is False, so an existing destination makes the copy throw and this returns
            ' False; MoveFile below follows the same rule.
            My.Computer.FileSystem.CopyFile(source, dest, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function MoveFile(ByVal source As String, ByVal dest As String) As Boolean
        Try
            My.Computer.FileSystem.MoveFile(source, dest, False)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RenameFile(ByVal source As String, ByVal dest As String) As Boolean
        Try
            ' My.Computer.FileSystem.RenameFile takes a new name only, not a path; a dest that
            ' holds a folder part throws and gives False.
            My.Computer.FileSystem.RenameFile(source, dest)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DeleteFile(ByVal source As String, Optional ByVal bSendToRecycleBin As Boolean = True) As Boolean
        Try
            If bSendToRecycleBin Then
                ' Only error dialogs are shown; a cancelled dialog throws, and that exception,
                ' like a missing file or a denied delete, ends up as False.
                My.Computer.FileSystem.DeleteFile(source, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.ThrowException)
            Else
                My.Computer.FileSystem.DeleteFile(source, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.ThrowException)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub DrawImageTransparently(ByVal g As Graphics, ByVal SourceImg As Image, ByVal Transcolor As Color)
        Dim bmpData As BitmapData
        Dim attributes As New ImageAttributes()
        ' A color key with the same low and high value makes only pixels of exactly Transcolor
        ' transparent.
        attributes.SetColorKey(Transcolor, Transcolor, ColorAdjustType.Default)
        Dim sourceBmp As New Bitmap(SourceImg)
        Dim rect As New Rectangle(0, 0, sourceBmp.Width, sourceBmp.Height)
        bmpData = sourceBmp.LockBits(rect, ImageLockMode.ReadOnly, sourceBmp.PixelFormat)
        ' This bitmap wraps the locked pixel memory directly through Scan0 and the source stride,
        ' reading each row as 32-bit ARGB, so it may only live while the bits stay locked.
        Dim argbBmp As New Bitmap(bmpData.Width, bmpData.Height, bmpData.Stride, PixelFormat.Format32bppArgb, bmpData.Scan0)
        g.DrawImage(argbBmp, New Rectangle(0, 0, sourceBmp.Width, sourceBmp.Height), 0, 0, sourceBmp.Width, sourceBmp.Height, GraphicsUnit.Pixel, attributes)
        ' The order matters: the wrapper over the locked memory is disposed before UnlockBits
        ' releases that memory, and only then is the source copy disposed.
        argbBmp.Dispose()
        sourceBmp.UnlockBits(bmpData)
        sourceBmp.Dispose()
        attributes.Dispose()
    End Sub

    Public Sub FitImageToPicturebox(ByVal mImage As Image, ByVal Pic As PictureBox, ByVal WH As Integer)
        If mImage Is Nothing Then
            Pic.Image = Nothing
            Exit Sub
        End If
        Dim top As Integer = 0
        Dim leftPos As Integer = 0
        Dim resized As Bitmap = Nothing
        ' The longer side becomes WH and the other side keeps the aspect ratio, centred on the
        ' square: a 400x200 image with WH=100 becomes 100x50 drawn at top=25.
        If mImage.Width > mImage.Height Then
            resized = New Bitmap(mImage, WH, CInt(WH * (mImage.Height / mImage.Width)))
            top = CInt((WH - resized.Height) / 2)
        ElseIf mImage.Width < mImage.Height Then
            resized = New Bitmap(mImage, CInt(WH * (mImage.Width / mImage.Height)), WH)
            leftPos = CInt((WH - resized.Width) / 2)
        ElseIf mImage.Width = mImage.Height Then
            resized = New Bitmap(mImage, WH, WH)
        End If
        ' The box always ends up holding a new WH-by-WH white canvas with the scaled image on top.
        Pic.Image = New Bitmap(WH, WH)
        Dim gr As Graphics = Graphics.FromImage(Pic.Image)
        gr.Clear(Color.White)
        gr.DrawImage(resized, New Point(leftPos, top))
        gr.Dispose()
        resized.Dispose()
    End Sub

    ''' <summary>
    ''' Same scale-and-centre logic as FitImageToPicturebox, but the WH-by-WH bitmap is returned to
    ''' the caller, who owns it; a Nothing image gives a plain white square.
    ''' </summary>
    Public Function ResizeImagetoSquare(ByVal mImage As Image, ByVal WH As Integer) As Image
        Dim top As Integer = 0
        Dim leftPos As Integer = 0
        Dim resized As Bitmap = Nothing
        Dim square As New Bitmap(WH, WH)
        Dim gr As Graphics = Graphics.FromImage(square)
        gr.Clear(Color.White)
        If mImage IsNot Nothing Then
            If mImage.Width > mImage.Height Then
                resized = New Bitmap(mImage, WH, CInt(WH * (mImage.Height / mImage.Width)))
                top = CInt((WH - resized.Height) / 2)
            ElseIf mImage.Width < mImage.Height Then
                resized = New Bitmap(mImage, CInt(WH * (mImage.Width / mImage.Height)), WH)
                leftPos = CInt((WH - resized.Width) / 2)
            ElseIf mImage.Width = mImage.Height Then
                resized = New Bitmap(mImage, WH, WH)
            End If
            gr.DrawImage(resized, New Point(leftPos, top))
        End If
        gr.Dispose()
        If resized IsNot Nothing Then
            resized.Dispose()
        End If
        Return square
    End Function

    ''' <summary>
    ''' Gives the box a blank bitmap the same size as the control when it has none or the current
    ''' one has another size; a bitmap that already matches is kept with its drawing.
    ''' </summary>
    Public Sub EnsureImage(ByVal Pic As PictureBox)
        If Pic.Image Is Nothing Then
            Pic.Image = New Bitmap(Pic.Width, Pic.Height)
            Exit Sub
        End If
        If Not (Pic.Width = Pic.Image.Width) Or Not (Pic.Height = Pic.Image.Height) Then
            Pic.Image = New Bitmap(Pic.Width, Pic.Height)
        End If
    End Sub

    Public Function StringFromResource(ByVal ResFileName As String) As String
        Dim result As String
        Try
            Dim resStream As Stream
            Dim asm As Assembly = Assembly.GetExecutingAssembly()
            ' The resource name is qualified by prefixing the assembly's simple name and a dot; a
            ' name that doesn't exist gives a null stream, the reader throws, and the result is
            ' "".
            ResFileName = asm.GetName().Name & "." & ResFileName
            resStream = asm.GetManifestResourceStream(ResFileName)
            Dim reader As New StreamReader(resStream)
            result = reader.ReadToEnd()
            reader.Close()
            resStream.Close()
        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function

    ''' <summary>
    ''' No error handling here: a missing resource or bad image data throws to the caller.
    ''' </summary>
    Public Function ImageFromResource(ByVal ResFileName As String) As Image
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        ResFileName = asm.GetName().Name & "." & ResFileName
        Dim resStream As Stream = asm.GetManifestResourceStream(ResFileName)
        ' The image reads from its stream as long as it lives, so the stream stays open.
        Return System.Drawing.Image.FromStream(resStream)
    End Function

    Public Function IconFromResource(ByVal ResFileName As String) As Icon
        Dim result As Icon
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        ResFileName = asm.GetName().Name & "." & ResFileName
        Dim resStream As Stream = asm.GetManifestResourceStream(ResFileName)
        result = New Icon(resStream)
        resStream.Close()
        Return result
    End Function

    Public Function BytesFromResource(ByVal ResFileName As String) As Byte()
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        ResFileName = asm.GetName().Name & "." & ResFileName
        Dim resStream As Stream = asm.GetManifestResourceStream(ResFileName)
        ' The array is sized from the stream length, so an empty resource gives an empty array.
        Dim bytes(CInt(resStream.Length - 1)) As Byte
        resStream.Read(bytes, 0, CInt(resStream.Length))
        resStream.Close()
        Return bytes
    End Function

    Public Sub PlayResourceWav(ByVal ResFileName As String)
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        ResFileName = asm.GetName().Name & "." & ResFileName
        Dim resStream As Stream = asm.GetManifestResourceStream(ResFileName)
        Dim bytes(CInt(resStream.Length - 1)) As Byte
        resStream.Read(bytes, 0, CInt(resStream.Length))
        ' The sound plays asynchronously from the array, so it stays pinned until the next sound starts.
        Dim pin As System.Runtime.InteropServices.GCHandle = System.Runtime.InteropServices.GCHandle.Alloc(bytes, System.Runtime.InteropServices.GCHandleType.Pinned)
        ' The pin from the previous sound is freed only after the new one has started, so the
        ' buffer of the sound now playing is never released early; if PlaySound fails, the new pin
        ' is freed and the old one kept.
        If PlaySound(pin.AddrOfPinnedObject(), IntPtr.Zero, 8215) Then
            If wavPin.IsAllocated Then wavPin.Free()
            wavPin = pin
        Else
            pin.Free()
        End If
        resStream.Close()
    End Sub

    ''' <summary>
    ''' Copies an embedded resource to a file: any existing file goes to the Recycle Bin, then
    ''' FileSave writes the bytes. A missing resource or a write error returns False.
    ''' </summary>
    Public Function SaveResource(ByVal ResFileName As String, ByVal filename As String) As Boolean
        Try
            If FileExists(filename) Then
                DeleteFile(filename, True)
            End If
            Dim asm As Assembly = Assembly.GetExecutingAssembly()
            ResFileName = asm.GetName().Name & "." & ResFileName
            Dim resStream As Stream = asm.GetManifestResourceStream(ResFileName)
            Dim bytes(CInt(resStream.Length - 1)) As Byte
            resStream.Read(bytes, 0, CInt(resStream.Length))
            resStream.Close()
            FileSave(filename, bytes)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function StringToBytes(ByVal Data As String) As Byte()
        ' ASCII turns every character above 127 into "?", so non-English text does not survive a
        ' round trip through BytesToString.
        Dim enc As Encoding = Encoding.ASCII
        Return enc.GetBytes(Data)
    End Function

    Public Function BytesToString(ByVal mBytes() As Byte) As String
        Dim enc As Encoding = Encoding.ASCII
        Return enc.GetString(mBytes)
    End Function

    Public Function UnicodeBytesToString(ByVal mBytes() As Byte) As String
        Dim enc As Encoding = Encoding.Unicode
        ' Reads the bytes as UTF-16 little-endian and cuts the text at its first null character.
        Return StripTerminator(enc.GetString(mBytes))
    End Function

    Public Function ImageToBytes(ByVal mImg As Image) As Byte()
        Dim result As Byte() = Nothing
        If mImg IsNot Nothing Then
            Dim ms As New MemoryStream()
            ' Always saved as JPEG, which is lossy and drops transparency; a Nothing image gives
            ' Nothing.
            mImg.Save(ms, ImageFormat.Jpeg)
            result = ms.ToArray()
        End If
        Return result
    End Function

    Public Function BytesToImage(ByVal mBytes() As Byte) As Image
        Dim result As Image = Nothing
        ' Empty input or bytes that are not a readable image give Nothing. The stream is not
        ' closed because, as with ImageFromResource, the image keeps reading from it.
        If mBytes.Length <> 0 Then
            Dim ms As New MemoryStream(mBytes)
            Try
                result = System.Drawing.Image.FromStream(ms)
            Catch ex As Exception
            End Try
        End If
        Return result
    End Function

    Public Function GetHash(ByVal mBytes() As Byte) As Byte()
        ' MD5 always yields 16 bytes, which CompareHashes can compare.
        Dim md5 As New MD5CryptoServiceProvider()
        Return md5.ComputeHash(mBytes)
    End Function

    Public Function CompareHashes(ByVal mHash1() As Byte, ByVal mHash2() As Byte) As Boolean
        ' Latin-1 gives each of the 256 byte values a character of its own.
        Dim enc As Encoding = Encoding.GetEncoding(28591)
        ' Arrays of different lengths give strings of different lengths and so compare unequal.
        Return enc.GetString(mHash1).Equals(enc.GetString(mHash2))
    End Function

    Public Function MakeBase64(ByVal Text As String) As String
        Dim enc As Encoding = Encoding.ASCII
        ' The text is encoded as ASCII before Base64: "Hi" gives the bytes 72, 105, which encode
        ' to "SGk=".
        Dim bytes() As Byte = enc.GetBytes(Text)
        Return Convert.ToBase64String(bytes)
    End Function

    Public Function IsControlPressed() As Boolean
        Return GetKeyState(VK_CONTROL) < 0
    End Function

    Public Sub HandleNumberDecimalOnlyKeyPress(ByRef e As KeyPressEventArgs)
        ' Setting Handled drops the character from the control. Digits, "." and backspace
        ' (character 8) pass; more than one "." is not checked here.
        If Not Char.IsNumber(e.KeyChar) And Not e.KeyChar.Equals("."c) And Not e.KeyChar.Equals(ChrW(8)) Then
            e.Handled = True
        End If
    End Sub

    Public Sub HandleNumberOnlyKeyPress(ByRef e As KeyPressEventArgs)
        ' Only digits and backspace pass through to the control.
        If Not Char.IsNumber(e.KeyChar) And Not e.KeyChar.Equals(ChrW(8)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses powers of 1024: 500 gives "500 bytes", 1536 gives "1.50 KB", 5,000,000 gives "4.77 MB".
    ''' Only values above 1024 MB reach GB, so exactly 1 GiB shows as "1024.00 MB"; zLen is an
    ''' Integer, so about 2 GB is the most it can hold.
    ''' </summary>
    Public Function GetFileSizeString(ByVal zLen As Integer) As String
        Dim result As String
        If zLen < 1024 Then
            result = String.Format(CStr(zLen)) & " bytes"
        ElseIf zLen < 1024 ^ 2 Then
            result = Format(zLen / 1024, "0.00") & " KB"
        ElseIf zLen / 1024 ^ 2 > 1024 Then
            result = Format(zLen / 1024 ^ 3, "0.00") & " GB"
        Else
            result = Format(zLen / 1024 ^ 2, "0.00") & " MB"
        End If
        Return result
    End Function

    Public Function IsValidEmail(ByVal strIn As String) As Boolean
        Return Regex.IsMatch(strIn, "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
    End Function

    ''' <summary>
    ''' Returns money text with exactly two decimals, cut rather than rounded: "12.5" gives "12.50",
    ''' "3.999" gives "3.99", "007" gives "7.00" and "0" gives "0.00"; input that is not numeric
    ''' gives "".
    ''' </summary>
    Public Function CleanCash(ByVal Cash As String) As String
        If Not IsNumeric(Cash) Then
            Return ""
        Else
            Dim result As String = ""
            If Cash.IndexOf(".") = -1 Then
                result = Cash & ".00"
            Else
                Dim parts() As String = Split(Cash, ".")
                If parts(1).Length > 2 Then
                    parts(1) = parts(1).Remove(2, parts(1).Length - 2)
                ElseIf parts(1).Length = 1 Then
                    parts(1) = parts(1) & "0"
                ElseIf parts(1).Length = 0 Then
                    parts(1) = "00"
                End If
                result = Join(parts, ".")
            End If
            ' Removing leading zeros turns "0.50" into ".50", so the next step puts back one zero
            ' before the point.
            result = result.TrimStart("0"c)
            If result.StartsWith(".") Then
                result = "0" & result
            End If
            Return result
        End If
    End Function

    ''' <summary>
    ''' Sets the number of decimals by cutting or padding, never rounding: with DecPlaces 2,
    ''' "3.14159" gives "3.14" and "5" gives "5.00"; with 0, "007.9" gives "7". Input that is not
    ''' numeric gives "".
    ''' </summary>
    Public Function CleanNumber(ByVal Num As String, Optional ByVal DecPlaces As Integer = 0) As String
        If Not IsNumeric(Num) Then
            Return ""
        Else
            Dim result As String = ""
            Dim parts() As String
            If DecPlaces > 0 Then
                If Num.IndexOf(".") > -1 Then
                    parts = Split(Num, ".")
                    If parts(1).Length > DecPlaces Then
                        parts(1) = Left(parts(1), DecPlaces)
                    ElseIf parts(1).Length < DecPlaces Then
                        parts(1) = parts(1).PadRight(DecPlaces, "0"c)
                    End If
                    result = Join(parts, ".")
                Else
                    result = (Num & ".").PadRight(Num.Length + 1 + DecPlaces, "0"c)
                End If
            ElseIf Num.IndexOf(".") > -1 Then
                parts = Split(Num, ".")
                result = parts(0)
            Else
                result = Num
            End If
            result = result.TrimStart("0"c)
            ' A value made only of zeros, such as "000" or "0.9" cut to "0", is empty once its
            ' zeros are trimmed, so it becomes "0".
            If result.Trim().Length = 0 Then
                result = "0"
            End If
            If result.StartsWith(".") Then
                result = "0" & result
            End If
            Return result
        End If
    End Function

    Public Function SQLString(ByVal InPutString As String) As String
        ' Doubles each single quote so the text can sit inside a quoted SQL literal: "O'Brien"
        ' becomes "O''Brien".
        Return Replace(InPutString, "'", "''")
    End Function

    Public Function AreStringArraysIdentical(ByVal Array1() As String, ByVal Array2() As String) As Boolean
        ' Compares the two arrays as single strings, each joined with spaces between the items.
        Return Join(Array1, " ") = Join(Array2, " ")
    End Function

    Public Function VersionString() As String
        Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location)
        Return info.FileMajorPart & "." & info.FileMinorPart & "." & info.FileBuildPart.ToString().Substring(0, 1) & "." & info.FilePrivatePart.ToString().Substring(0, 1)
    End Function

    Public Sub INIWrite(ByVal FileName As String, ByVal Section As String, ByVal Key As String, ByVal Text As String)
        ' Win32 creates the file, section and key as needed; an existing key is overwritten.
        WritePrivateProfileString(Section, Key, Text, FileName)
    End Sub

    Public Function INIRead(ByVal FileName As String, ByVal Section As String, ByVal Key As String, Optional ByVal DefaultValue As String = "") As String
        ' The 255-character buffer limits a value to 254 characters, the API's limit once it keeps
        ' room for the null.
        Dim buffer As String = Space(255)
        Dim length As Long
        ' The API's return value is the number of characters copied, so Left keeps exactly the
        ' value. An empty value and a missing key both come back as length 0, so both give
        ' DefaultValue.
        length = GetPrivateProfileString(Section, Key, "", buffer, Len(buffer), FileName)
        buffer = Left(buffer, CInt(length))
        If buffer.Length = 0 Then
            buffer = DefaultValue
        End If
        Return buffer
    End Function

    Public Sub INIDeleteSection(ByVal FileName As String, ByVal Section As String)
        DeletePrivateProfileSection(Section, 0, 0, FileName)
    End Sub

    Public Sub INIDeleteKey(ByVal FileName As String, ByVal Section As String, ByVal Key As String)
        ' A null value deletes the key in Win32 instead of writing an empty string.
        WritePrivateProfileString(Section, Key, Nothing, FileName)
    End Sub

    ''' <summary>
    ''' With Section given, returns that section's lines as "key€value" entries, with section
    ''' matched without regard to case; with Section empty, returns every non-empty line, headers
    ''' included, as "SECTION€line" with the section upper-cased. Lines are trimmed, and ";" comment
    ''' lines get no special treatment.
    ''' </summary>
    Public Function INIReadAllSection(ByVal FileName As String, Optional ByVal Section As String = "") As List(Of String)
        Dim line As String
        Dim entry As String
        Dim currentSection As String = ""
        Dim reader As StreamReader
        ' Starts True, so with a Section filter any lines before the first header are also taken
        ' as entries.
        Dim inSection As Boolean = True
        IniData = New List(Of String)
        reader = New StreamReader(FileName)
        Do While Not reader.EndOfStream
            line = reader.ReadLine().Trim()
            ' In VB, Integer And Boolean is a bitwise And with True as -1, so this is non-zero,
            ' and so True, only for a non-empty header line.
            If line.Length And IsSelection(line) Then
                currentSection = RemoveBrackets(line)
                If Section.Length > 0 And currentSection.ToUpper() <> Section.ToUpper() Then
                    inSection = False
                Else
                    inSection = True
                End If
            End If
            If line.Length And inSection Then
                If Section.Length > 0 Then
                    If Not IsSelection(line) Then
                        ' Only the first "=" separates key from value; later ones are put back, so
                        ' "name=John=Doe" gives "name€John=Doe", and a line without "=" gives
                        ' "name€".
                        Dim parts() As String = line.Split("="c)
                        entry = parts(0) & SplitChar
                        If parts.Length > 1 Then
                            entry &= parts(1)
                            For x As Integer = 2 To parts.Length - 1
                                entry = entry & AssignChar & parts(x)
                            Next
                        End If
                        IniData.Add(entry)
                    End If
                Else
                    ' Header lines are kept in this mode too: "[Main]" gives "MAIN€[Main]", and
                    ' lines before any header get an empty section name, as in "€line".
                    IniData.Add(currentSection.ToUpper() & SplitChar & line)
                End If
            End If
        Loop
        reader.Close()
        Return IniData
    End Function

    ''' <summary>
    ''' Returns the text before SplitChar in an INIReadAllSection entry; the entry must contain
    ''' SplitChar, since Substring cannot take the -1 that IndexOf returns when it is missing.
    ''' </summary>
    Private Function GetSelection(ByVal TmpLine As String) As String
        Dim pos As Integer = TmpLine.IndexOf(SplitChar)
        If pos = 0 Then
            Return ""
        Else
            Return TmpLine.Substring(0, pos)
        End If
    End Function

    Private Function IsMatch(ByVal Source As String, ByVal FindStr As String) As Boolean
        ' CompareMethod.Text makes the comparison ignore case: "Main" matches "MAIN".
        Return StrComp(Source, FindStr, CompareMethod.Text) = 0
    End Function

    Private Function IsSelection(ByVal TempLine As String) As Boolean
        Return TempLine.StartsWith(SelectionStart) And TempLine.EndsWith(SelectionEnd)
    End Function

    Private Function RemoveBrackets(ByVal TempLine As String) As String
        ' Drops the first and last character, so "[Main]" gives "Main" and "[]" gives "".
        Return TempLine.Substring(1, TempLine.Length - 2)
    End Function

    ''' <summary>
    ''' Returns the index of the first matching item, or -1 when none matches; LVM_FINDITEM compares
    ''' text without regard to case, and wParam -1 starts the search at the first item.
    ''' </summary>
    Public Function ListviewFind(ByVal LV As ListView, ByVal FindWhat As String, Optional ByVal WholeItemText As Boolean = False) As Integer
        Dim info As LVFINDINFO
        If WholeItemText Then
            info.flags = LVFI_STRING
        Else
            info.flags = LVFI_PARTIAL
        End If
        info.psz = FindWhat
        info.lParam = 0
        info.pt.X = 0
        info.pt.Y = 0
        info.vkDirection = 0
        Return SendMessage(LV.Handle, LVM_FINDITEM, -1, info)
    End Function

    Public Sub NoListviewHScrollbar(ByVal mLV As ListView)
        Dim countPerPage, newWidth As Long
        ' LVM_GETCOUNTPERPAGE gives how many items fit fully in the visible area; more items than
        ' that bring up a vertical scroll bar, which takes width from the first column.
        countPerPage = SendMessage(mLV.Handle, LVM_GETCOUNTPERPAGE, 0, 0)
        If countPerPage < mLV.Items.Count Then
            ' Example: a 300-pixel-wide list with 50 items, 20 per page and a 17-pixel scroll bar
            ' gives column 0 a width of 283, so no horizontal bar appears. The list needs at least
            ' one column.
            newWidth = mLV.Width - SystemInformation.VerticalScrollBarWidth
        Else
            newWidth = mLV.Width
        End If
        If mLV.Columns(0).Width <> newWidth Then
            mLV.Columns(0).Width = CInt(newWidth)
        End If
    End Sub

    Public Function GetNodeAtPoint(ByVal mTV As TreeView, ByVal e As MouseEventArgs) As TreeNode
        Dim node As TreeNode = Nothing
        Dim hItem As IntPtr
        Dim hitInfo As TVHITTESTINFO
        ' The mouse coordinates are client-relative, which is what TVM_HITTEST expects.
        hitInfo.pt.x = e.X
        hitInfo.pt.y = e.Y
        hItem = SendMessage(mTV.Handle, TVM_HITTEST, 0, hitInfo)
        ' A non-zero handle alone isn't enough: the flags must show the point is on the node's
        ' icon, label or state icon, not on its indentation or the blank area of its row.
        If hItem <> IntPtr.Zero AndAlso (hitInfo.flags And TVHT_ONITEM) <> 0 Then
            node = TreeNode.FromHandle(mTV, hItem)
        End If
        Return node
    End Function

    Public Function LoadSerializedObject(ByVal mPath As String) As Object
        Dim result As Object = Nothing
        ' A missing file, an empty file or data that fails to deserialize all give Nothing.
        If File.Exists(mPath) Then
            Dim formatter As New BinaryFormatter()
            Dim fs As New FileStream(mPath, FileMode.Open, FileAccess.Read)
            If fs.Length > 0 Then
                Try
                    result = formatter.Deserialize(fs)
                Catch ex As Exception
                End Try
            End If
            fs.Close()
        End If
        Return result
    End Function

    Public Sub SaveSerializedObject(ByVal mPath As String, ByVal obj As Object)
        Dim formatter As BinaryFormatter
        Dim fs As FileStream
        Dim ms As New MemoryStream()
        formatter = New BinaryFormatter()
        ' Serialized first: an object that cannot be serialized throws before the old file is touched.
        formatter.Serialize(ms, obj)
        If File.Exists(mPath) Then
            DeleteFile(mPath, True)
        End If
        ' The old file has already gone to the Recycle Bin, and FileMode.Create would truncate one
        ' anyway, so the file ends up holding only the new bytes.
        fs = New FileStream(mPath, FileMode.Create, FileAccess.ReadWrite)
        ms.WriteTo(fs)
        fs.Close()
    End Sub

    ''' <summary>
    ''' Cuts at the first null character: a buffer holding "C:\Windows", a null and padding gives
    ''' "C:\Windows"; text without a null is returned unchanged.
    ''' </summary>
    Public Function StripTerminator(ByVal mString As String) As String
        Dim pos As Integer = mString.IndexOf(ControlChars.NullChar)
        If pos > -1 Then
            Return mString.Remove(pos, mString.Length - pos)
        Else
            Return mString
        End If
    End Function

    Public Function RandomNumber(ByVal Max As Double, ByVal min As Double) As Object
        ' Randomize reseeds from the system timer on each call.
        Randomize()
        ' Gives an integer from min to Max inclusive: for min 1 and Max 6, 6*Rnd()+1 lies in
        ' [1,7), so Int yields 1 through 6; the result is returned boxed as Object.
        Return CInt(Int((Max - min + 1) * Rnd() + min))
    End Function

    ''' <summary>
    ''' XORs each character with the key character in the same position, cycling through the key. A
    ''' result of character 0 happens only when the input equals the key character, and then the
    ''' input is kept; applying the function a second time gives back the original, including for
    ''' these characters.
    ''' </summary>
    Public Function PlainBoboIt(ByVal ToBobo As String) As String
        Dim pos, keyPos As Long
        Dim result As String
        Dim key As String = "KEY_PLACEHOLDER"
        result = Space(Len(ToBobo))
        keyPos = 1
        For pos = 1 To Len(ToBobo)
            If keyPos > Len(key) Then
                keyPos = 1
            End If
            Mid(result, CInt(pos), 1) = Chr(Asc(Mid(ToBobo, CInt(pos), 1)) Xor Asc(Mid(key, CInt(keyPos), 1)))
            If Asc(Mid(result, CInt(pos), 1)) = 0 Then
                Mid(result, CInt(pos), 1) = Mid(ToBobo, CInt(pos), 1)
            End If
            keyPos = keyPos + 1
        Next
        Return result
    End Function

    Public Function IsNetAvailable() As Boolean
        Dim request As HttpWebRequest
        Dim host As String
        Dim hostEntry As IPHostEntry
        ' WebRequest.Create only parses the URL and opens no connection; the request serves only
        ' to get its host name.
        request = CType(WebRequest.Create("http://www.welbetor.com"), HttpWebRequest)
        host = request.Address.Host
        Try
            ' Success means only that the host name resolved through DNS; no data is sent to the
            ' host.
            hostEntry = Dns.GetHostByName(host)
            ' Reading the first address throws when the list is empty, which also gives False.
            hostEntry.AddressList.GetValue(0).ToString()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the current Windows identity: My.User is never authenticated in a service.
    ''' </summary>
    Public Function isAdministrator() As Boolean
        ' True only when the current process token includes the built-in Administrators group.
        If New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class


#End Region
