Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Namespace cls_Extenders
Public Module modString
    <Runtime.CompilerServices.Extension()> _
    Public Function ToProper(ByVal text As String) As String
        Return StrConv(text, VbStrConv.ProperCase)
    End Function

    ''' <summary>
    ''' Returns all the characters to the left ot the length position
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function Left(ByVal Text As String, ByVal Length As Integer) As String

        Return Text.Substring(0, Length)
    End Function

    ''' <summary>
    ''' Returns the last Length characters of the string
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function Right(ByVal Text As String, ByVal Length As Integer) As String

        Return Text.Substring(Text.Length - Length)
    End Function

    ''' <summary>
    ''' Returns all characters to the left of the search string
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function LeftOf(ByVal Text As String, ByVal Search As String, Optional ByVal CaseSensitive As Boolean = True) As String

        Dim intStart As Integer = 10
        Dim strResult As String = ""
        intStart = 20
        Dim x As Integer
        Try
            intStart = 30
            x = 0

            intStart = 40
            If CaseSensitive = True Then
                intStart = 50
                x = Text.IndexOf(Search)
                intStart = 60
            Else
                intStart = 70
                x = Text.ToLower.IndexOf(Search.ToLower)
                intStart = 80
            End If

            intStart = 90
            strResult = Text.Substring(0, x)
            intStart = 100

        Catch ex As Exception
            intStart = 110
            strResult = Text
            intStart = 120
        End Try

        intStart = 130
        Return strResult

    End Function


    ''' <summary>
    ''' Returns all characters to the right of the seacrh string
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function RightOf(ByVal Text As String, ByVal Search As String, Optional ByVal CaseSensitive As Boolean = True) As String

        Dim intStart As Integer = 10
        Dim strResult As String = ""
        intStart = 20

        Dim x As Integer

        Try
            intStart = 30
            x = 0

            intStart = 40
            If CaseSensitive = True Then
                intStart = 50
                x = Text.IndexOf(Search)
                intStart = 60
            Else
                intStart = 70
                x = Text.ToLower.IndexOf(Search.ToLower)
                intStart = 80
            End If

            intStart = 90
            If x < 0 Then
                strResult = Text
            Else
                strResult = Text.Substring(x + Search.Length, Text.Length - x - Search.Length)
            End If
            intStart = 100

        Catch ex As Exception
            intStart = 110
            strResult = Text
            intStart = 120
        End Try

        intStart = 130
        Return strResult

    End Function

    ''' <summary>
    ''' Returns all characters to the left of the search string (last search)
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function LeftOfRev(ByVal Text As String, ByVal Search As String, Optional ByVal CaseSensitive As Boolean = True) As String

        Dim intStart As Integer = 10
        Dim strResult As String = ""
        intStart = 20
        Dim x As Integer
        Try
            intStart = 30
            x = 0

            intStart = 40
            If CaseSensitive = True Then
                intStart = 50
                x = Text.LastIndexOf(Search)
                intStart = 60
            Else
                intStart = 70
                x = Text.ToLower.LastIndexOf(Search.ToLower)
                intStart = 80
            End If

            intStart = 90
            strResult = Text.Substring(0, x)
            intStart = 100

        Catch ex As Exception
            intStart = 110
            strResult = Text
            intStart = 120
        End Try

        intStart = 130
        Return strResult

    End Function

    ''' <summary>
    ''' Returns all characters to the right of the search string (last search)
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function RightOfRev(ByVal Text As String, ByVal Search As String, Optional ByVal CaseSensitive As Boolean = True) As String

        Dim intStart As Integer = 10
        Dim strResult As String = ""
        intStart = 20

        Dim x As Integer

        Try
            intStart = 30
            x = 0

            intStart = 40
            If CaseSensitive = True Then
                intStart = 50
                x = Text.LastIndexOf(Search)
                intStart = 60
            Else
                intStart = 70
                x = Text.ToLower.LastIndexOf(Search.ToLower)
                intStart = 80
            End If

            intStart = 90
            If x < 0 Then
                strResult = Text
            Else
                strResult = Text.Substring(x + Search.Length, Text.Length - x - Search.Length)
            End If
            intStart = 100

        Catch ex As Exception
            intStart = 110
            strResult = Text
            intStart = 120
        End Try

        intStart = 130
        Return strResult

    End Function

    ''' <summary>
    ''' Returns all characters between Searchleft and SearchRight.  Last Right Search
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function InBetween(ByVal Text As String, ByVal SearchLeft As String, ByVal SearchRight As String, Optional ByVal CaseSensitive As Boolean = True) As String
        Dim strResult As String
        strResult = Text

        strResult = strResult.LeftOfRev(SearchRight, CaseSensitive)
        strResult = strResult.RightOf(SearchLeft, CaseSensitive)

        Return strResult
    End Function

    ''' <summary>
    ''' Returns String Converted to Integer - if Not Integer then return as zero
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function ToInteger(ByVal s As String) As Integer
        Dim i As Integer = 0
        Integer.TryParse(s, i)
        Return i
    End Function

    ''' <summary>
    ''' Returns Value True is String is Integer
    ''' </summary>
    <Runtime.CompilerServices.Extension()> _
    Public Function IsInteger(ByVal s As String) As Boolean
        Return New Regex("^-[0-9]+$|^[0-9]+$").Match(s).Success

    End Function

#Region " EncryptTripleDES"

    ''' <summary>
    ''' This Is the Triple DES Encryption function.  It recieves plain text And 
    ''' returns a base64 encoded result.
    ''' Function will return the encrypted cipher text.
    ''' </summary>
    ''' <param name="sIn">String to be encrypted.</param>
    ''' <param name="sKey">Key used for encryption.</param>
    ''' <param name="bStatus">Not used by the encryption process.</param>
    ''' <returns>String that has been encrypted.</returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function EncryptTripleDES(ByVal sIn As String, ByVal sKey As String, Optional ByRef bStatus As Boolean = False) As String

        Dim intStart As Integer = 10
        Dim DES As New TripleDESCryptoServiceProvider()
        intStart = 20
        Dim hashMD5 As New MD5CryptoServiceProvider
        intStart = 30
        Dim strResult As String

        intStart = 40

        Try
            intStart = 50
            sKey = ScrambleKey(sKey)
            intStart = 60
            'Perform the encryption. 
            DES.Key = hashMD5.ComputeHash(Encoding.UTF7.GetBytes(sKey))
            intStart = 70
            DES.Mode = CipherMode.ECB

            intStart = 80

            'Create a DESEncrypter from the DESCryptoServiceProvider  Class
            Dim DESEncrypter As ICryptoTransform = DES.CreateEncryptor
            intStart = 90

            'Get a byte array of the string
            Dim Buffer() As Byte = Encoding.UTF7.GetBytes(sIn)
            intStart = 100

            'Transform and return the string 
            strResult = Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            intStart = 110

        Catch exErr As Exception
            intStart = 120
            strResult = ""

            intStart = 130
        End Try
        intStart = 140
        Return strResult

    End Function

#End Region

#Region " DecryptTripleDES"

    ''' <summary>
    ''' This is the Triple DES decryption function.  It recieves base64 encoded
    ''' cipher text And returns the result.
    ''' Function returns the decrypted string.
    ''' </summary>
    ''' <param name="sOut">String to be decrypted.</param>
    ''' <param name="sKey">Key used for decryption.</param>
    ''' <param name="bStatus">Boolean value indicating the success or failure of the decryption process.</param>
    ''' <returns>String that has been decrypted.</returns>
    <Runtime.CompilerServices.Extension()> _
    Public Function DecryptTripleDES(ByVal sOut As String, ByVal sKey As String, Optional ByRef bStatus As Boolean = False) As String

        Dim intStart As Integer = 10
        Dim strResult As String
        intStart = 20

        Dim DES As New TripleDESCryptoServiceProvider
        intStart = 30
        Dim hashMD5 As New MD5CryptoServiceProvider
        intStart = 40

        Try
            intStart = 50
            'initialize the crypto provider with a key. 
            bStatus = False
            intStart = 60

            sKey = ScrambleKey(sKey)
            intStart = 70
            DES.Key = hashMD5.ComputeHash(Encoding.UTF7.GetBytes(sKey))
            intStart = 80
            DES.Mode = CipherMode.ECB
            intStart = 90
            'Create a DESDecrypter from the DESCryptoServiceProvider Class
            Dim DESDecrypter As ICryptoTransform = DES.CreateDecryptor
            intStart = 100
            'Get a byte array from Base64 String
            Dim Buffer() As Byte = Convert.FromBase64String(sOut)
            intStart = 110
            'Return the Decrypted String
            strResult = Encoding.UTF7.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            intStart = 120

            bStatus = True
            intStart = 130

        Catch ex As Exception
            intStart = 140
            strResult = ""
            intStart = 150

        End Try
        intStart = 160
        Return strResult

    End Function

#End Region

    Private Function ScrambleKey(ByVal v_strKey As String) As String
        Dim objstring As StringBuilder = New StringBuilder
        Dim intCount As Integer

        For intCount = 1 To v_strKey.Length
            objstring.Append(Mid(v_strKey, v_strKey.Length - intCount + 1, 1))
        Next

        Return objstring.ToString()
    End Function

End Module
End Namespace
