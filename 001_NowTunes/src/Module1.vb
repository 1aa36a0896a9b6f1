''' <summary>
''' Helpers that Form1, Form2 and Form3 share: the program's folder and the encoding of the stored
''' passwords.
''' </summary>
Module Module1

    ' An encoded password starts with this mark, so a plain one typed into the INI is told apart. The
    ' rest is the password protected for the current user (ProtectedData), with the key as entropy.
    Private Const EncodedMark As String = "#NTP#"
    ' Earlier builds stored the password XORed with the key under this mark; it is still read.
    Private Const XorMark As String = "#NT#"

    ''' <summary>
    ''' The program's folder with its trailing separator. Callers append a file name.
    ''' </summary>
    Public Function GetAppPath() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location) & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Encodes a plain password, or one in the earlier form, for the current user with the key. An
    ''' empty or already encoded value comes back unchanged.
    ''' </summary>
    Public Function EncodePassword(ByVal text As String, ByVal key As String) As String
        If text = "" OrElse text.StartsWith(EncodedMark) Then
            Return text
        End If
        Dim data() As Byte = System.Text.Encoding.UTF8.GetBytes(DecodePassword(text, key))
        Return EncodedMark & Convert.ToBase64String(ProtectedData.Protect(data, System.Text.Encoding.UTF8.GetBytes(key), DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' Returns the plain text of an encoded password. A plain value comes back as it is.
    ''' </summary>
    Public Function DecodePassword(ByVal text As String, ByVal key As String) As String
        If text.StartsWith(EncodedMark) Then
            Return System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(text.Substring(EncodedMark.Length)), System.Text.Encoding.UTF8.GetBytes(key), DataProtectionScope.CurrentUser))
        End If
        If Not text.StartsWith(XorMark) Then
            Return text
        End If
        Return System.Text.Encoding.UTF8.GetString(XorKey(Convert.FromBase64String(text.Substring(XorMark.Length)), key))
    End Function

    ''' <summary>
    ''' What Process.Start runs to open a page with the system's browser. Mono's shell execute on Linux
    ''' never reaches the desktop's opener, so there xdg-open is started with the file.
    ''' </summary>
    Public Function BrowserStart(ByVal file As String) As ProcessStartInfo
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Return New ProcessStartInfo("xdg-open", """" & file & """") With {.UseShellExecute = False}
        End If
        Return New ProcessStartInfo(file)
    End Function

    Private Function XorKey(ByVal data() As Byte, ByVal key As String) As Byte()
        Dim keyBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(key)
        For i As Integer = 0 To data.Length - 1
            data(i) = data(i) Xor keyBytes(i Mod keyBytes.Length)
        Next
        Return data
    End Function

End Module
