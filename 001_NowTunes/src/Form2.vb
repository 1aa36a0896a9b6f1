' A settings dialog that reads its options from NowTunes.ini in the application folder when it
' loads and writes them back when Button1 is clicked. Values are kept in the FTP, Amazon,
' PlayList, Twitter and Window sections, and checkboxes are stored as "1" or "0". Both passwords
' go through EncodePassword before saving and through DecodePassword after loading. The
' CheckedChanged handlers keep dependent fields enabled only while their switch is on. The window
' position is saved on closing and restored on load, and other buttons open Form3 or Form4 or
' clear the stored playlist.
Imports System
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.ComponentModel

''' <summary>
''' Every INI call rebuilds the path from GetAppPath() &amp; "NowTunes.ini", so the load and save
''' handlers must spell the section and key names the same way or a saved value will never be read
''' back.
''' </summary>
Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The ANSI entry point, with strings marshalled as LPStr. The call fills lpReturnedString up
    ''' to nSize characters and falls back to lpDefault when the key or section is missing.
    ''' </summary>
    Public Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpReturnedString As StringBuilder, ByVal nSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As UInteger
    ''' <summary>
    ''' The ANSI writer, which returns nonzero on success. SetINIValue turns that result into a
    ''' Boolean.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Saves every control straight to the INI file one key at a time. Nothing is checked, the form
    ''' stays open, and the Boolean from each SetINIValue call is not looked at.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If CheckBox1.Checked = True Then
            SetINIValue("FTP", "FTPUse", "1", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("FTP", "FTPUse", "0", GetAppPath() & "NowTunes.ini")
        End If

        SetINIValue("FTP", "Server", ServerText.Text, GetAppPath() & "NowTunes.ini")
        SetINIValue("FTP", "UserName", UserText.Text, GetAppPath() & "NowTunes.ini")
        Dim CryptPassword As String
        ' Form2_Load passes the same literal to DecodePassword, so the two calls have to change
        ' together or stored passwords will not load back as they were saved.
        CryptPassword = EncodePassword(PassText.Text, "__NowTunes")
        SetINIValue("FTP", "Password", CryptPassword, GetAppPath() & "NowTunes.ini")
        SetINIValue("FTP", "Path", PathText.Text, GetAppPath() & "NowTunes.ini")
        SetINIValue("FTP", "HtmlName", HtmlText.Text, GetAppPath() & "NowTunes.ini")
        SetINIValue("FTP", "PlaylistName", PlaylistText.Text, GetAppPath() & "NowTunes.ini")
        ' The control's numeric Value is turned into text by implicit conversion. On load the
        ' value is forced back into the 1 to 100 range.
        SetINIValue("FTP", "PlaylistMax", PlayListMax.Value, GetAppPath() & "NowTunes.ini")
        SetINIValue("FTP", "PNGName", PNGText.Text, GetAppPath() & "NowTunes.ini")
        SetINIValue("Amazon", "AssociateID", AmazonText.Text, GetAppPath() & "NowTunes.ini")

        If ArtGetCheck.Checked = True Then
            SetINIValue("Amazon", "ArtWorkGet", "1", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("Amazon", "ArtWorkGet", "0", GetAppPath() & "NowTunes.ini")
        End If

        If ArtSaveCheck.Checked = True Then
            SetINIValue("Amazon", "ArtWorkSave", "1", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("Amazon", "ArtWorkSave", "0", GetAppPath() & "NowTunes.ini")
        End If

        If ActiveFTPCheck.Checked = True Then
            SetINIValue("FTP", "ActiveMode", "1", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("FTP", "ActiveMode", "0", GetAppPath() & "NowTunes.ini")
        End If

        If NonUploadCheck.Checked = True Then
            SetINIValue("FTP", "NonUploadUse", "1", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("FTP", "NonUploadUse", "0", GetAppPath() & "NowTunes.ini")
        End If

        SetINIValue("FTP", "NonUploadRate", NonUploadVal.Value, GetAppPath() & "NowTunes.ini")

        If UpWaitCheck.Checked = True Then
            SetINIValue("FTP", "UploadWaitUse", "1", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("FTP", "UploadWaitUse", "0", GetAppPath() & "NowTunes.ini")
        End If

        SetINIValue("FTP", "UploadWaitTime", UpWaitVal.Value, GetAppPath() & "NowTunes.ini")

        ' NotUse is the inverse of RadioButton1: selecting RadioButton1, which enables AmazonText,
        ' stores "0".
        If RadioButton1.Checked = True Then
            SetINIValue("Amazon", "NotUse", "0", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("Amazon", "NotUse", "1", GetAppPath() & "NowTunes.ini")
        End If

        ' RadioButton3 maps to CharCode "0". Any other selection stores "1", and on load any value
        ' but "0" selects RadioButton4.
        If RadioButton3.Checked = True Then
            SetINIValue("PlayList", "CharCode", "0", GetAppPath() & "NowTunes.ini")
        Else
            SetINIValue("PlayList", "CharCode", "1", GetAppPath() & "NowTunes.ini")
        End If

        SetINIValue("Twitter", "User", TwitUser.Text, GetAppPath() & "NowTunes.ini")
        CryptPassword = EncodePassword(TwitPass.Text, "__NowTunes")
        SetINIValue("Twitter", "Password", CryptPassword, GetAppPath() & "NowTunes.ini")

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

    End Sub

    ''' <summary>
    ''' Applies the saved window position, then fills each control from the INI file. The defaults
    ''' passed to GetINIValue decide what a first run with no file shows.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ReadString As String
        Dim ShowServerName As String
        Dim ShowTwitPassword As String
        Dim ShowUserName As String
        Dim ShowPath As String
        Dim ShowHtmlName As String
        Dim ShowPlaylistName As String
        Dim ShowPlayListMax As Long
        Dim ShowAmazonAssociateID As String
        Dim ShowEncodePassword As String
        Dim DecodeString As String
        Dim ShowPNGName As String
        Dim ShowPosX As String
        Dim ShowPosY As String

        ShowPosX = GetINIValue("Window", "Set1PosX", "150", GetAppPath() & "NowTunes.ini")
        ShowPosY = GetINIValue("Window", "Set1PosY", "100", GetAppPath() & "NowTunes.ini")

        ' IsNumeric guards the conversion. A stored value such as "abc" falls back to a fixed
        ' position instead of failing.
        If IsNumeric(ShowPosY) Then
            Me.Top = CLng(ShowPosY)
        Else
            Me.Top = 150
        End If

        If IsNumeric(ShowPosX) Then
            Me.Left = CLng(ShowPosX)
        Else
            Me.Left = 100
        End If


        ' The default here is "1", so a missing key leaves FTP enabled. Any stored text other than
        ' "1" clears the checkbox.
        ReadString = GetINIValue("FTP", "FTPUse", "1", GetAppPath() & "NowTunes.ini")

        If ReadString <> "1" Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If

        ' CheckedChanged fires only when Checked actually changes. If the checkbox already had the
        ' loaded value, its handler does not run, so the enabled state is set here directly.
        If CheckBox1.Checked = True Then
            ServerText.Enabled = True
            UserText.Enabled = True
            PassText.Enabled = True
            PathText.Enabled = True
            ActiveFTPCheck.Enabled = True
        Else
            ServerText.Enabled = False
            UserText.Enabled = False
            PassText.Enabled = False
            PathText.Enabled = False
            ActiveFTPCheck.Enabled = False
        End If


        ShowServerName = GetINIValue("FTP", "Server", "", GetAppPath() & "NowTunes.ini")
        ServerText.Text = ShowServerName
        ShowUserName = GetINIValue("FTP", "UserName", "", GetAppPath() & "NowTunes.ini")
        UserText.Text = ShowUserName
        ShowEncodePassword = GetINIValue("FTP", "Password", "", GetAppPath() & "NowTunes.ini")
        DecodeString = DecodePassword(ShowEncodePassword, "__NowTunes")
        PassText.Text = DecodeString
        ShowPath = GetINIValue("FTP", "Path", "", GetAppPath() & "NowTunes.ini")
        PathText.Text = ShowPath
        ShowHtmlName = GetINIValue("FTP", "HtmlName", "", GetAppPath() & "NowTunes.ini")
        HtmlText.Text = ShowHtmlName
        ShowPlaylistName = GetINIValue("FTP", "PlaylistName", "", GetAppPath() & "NowTunes.ini")
        PlaylistText.Text = ShowPlaylistName

        ReadString = GetINIValue("FTP", "PlaylistMax", "100", GetAppPath() & "NowTunes.ini")
        ' The string is implicitly converted to Long. For example, "250" becomes 250, fails the
        ' upper bound and is reset to 100, while "0" fails the lower bound and also becomes 100.
        ShowPlayListMax = ReadString

        If ShowPlayListMax < 1 Or ShowPlayListMax > 100 Then
            ShowPlayListMax = 100
        End If

        PlayListMax.Value = ShowPlayListMax

        ReadString = GetINIValue("FTP", "NonUploadUse", "0", GetAppPath() & "NowTunes.ini")
        If ReadString = "1" Then
            NonUploadCheck.Checked = True
            NonUploadVal.Enabled = True
        Else
            NonUploadCheck.Checked = False
            NonUploadVal.Enabled = False
        End If

        ReadString = GetINIValue("FTP", "NonUploadRate", "0", GetAppPath() & "NowTunes.ini")
        ' The same Long is reused for NonUploadRate, which has a 0 to 5 range. A stored "7"
        ' becomes 0.
        ShowPlayListMax = ReadString

        If ShowPlayListMax < 0 Or ShowPlayListMax > 5 Then
            ShowPlayListMax = 0
        End If

        NonUploadVal.Value = ShowPlayListMax

        ReadString = GetINIValue("Amazon", "ArtWorkSave", "0", GetAppPath() & "NowTunes.ini")
        If ReadString = "1" Then
            ArtSaveCheck.Checked = True
        Else
            ArtSaveCheck.Checked = False
        End If

        ReadString = GetINIValue("Amazon", "ArtWorkGet", "1", GetAppPath() & "NowTunes.ini")
        If ReadString = "1" Then
            ArtGetCheck.Checked = True
        Else
            ArtGetCheck.Checked = False
        End If

        ReadString = GetINIValue("FTP", "UploadWaitUse", "0", GetAppPath() & "NowTunes.ini")
        If ReadString = "1" Then
            UpWaitCheck.Checked = True
            UpWaitVal.Enabled = True
        Else
            UpWaitCheck.Checked = False
            UpWaitVal.Enabled = False
        End If

        ReadString = GetINIValue("FTP", "ActiveMode", "0", GetAppPath() & "NowTunes.ini")
        If ReadString = "1" Then
            ActiveFTPCheck.Checked = True
        Else
            ActiveFTPCheck.Checked = False
        End If

        ReadString = GetINIValue("FTP", "UploadWaitTime", "0", GetAppPath() & "NowTunes.ini")
        ' UploadWaitTime is limited to 0 to 60. A stored 90 becomes 0 before it reaches UpWaitVal.
        ShowPlayListMax = ReadString

        If ShowPlayListMax < 0 Or ShowPlayListMax > 60 Then
            ShowPlayListMax = 0
        End If

        UpWaitVal.Value = ShowPlayListMax

        ReadString = GetINIValue("Amazon", "NotUse", "0", GetAppPath() & "NowTunes.ini")
        ' Only the exact text "0" selects RadioButton1. Any other value selects RadioButton2 and
        ' disables AmazonText, and the next save writes "1".
        If ReadString = "0" Then
            RadioButton1.Checked = True
            RadioButton2.Checked = False
            AmazonText.Enabled = True
        Else
            RadioButton1.Checked = False
            RadioButton2.Checked = True
            AmazonText.Enabled = False
        End If

        ReadString = GetINIValue("PlayList", "CharCode", "0", GetAppPath() & "NowTunes.ini")
        If ReadString = "0" Then
            RadioButton3.Checked = True
            RadioButton4.Checked = False
        Else
            RadioButton3.Checked = False
            RadioButton4.Checked = True
        End If

        ShowPNGName = GetINIValue("FTP", "PNGName", "", GetAppPath() & "NowTunes.ini")
        PNGText.Text = ShowPNGName

        ' A missing key shows the placeholder associate ID instead of an empty box.
        ShowAmazonAssociateID = GetINIValue("Amazon", "AssociateID", "YOUR_ASSOCIATE_ID", GetAppPath() & "NowTunes.ini")
        AmazonText.Text = ShowAmazonAssociateID

        ShowUserName = GetINIValue("Twitter", "User", "", GetAppPath() & "NowTunes.ini")
        TwitUser.Text = ShowUserName
        ShowTwitPassword = GetINIValue("Twitter", "Password", "", GetAppPath() & "NowTunes.ini")
        ' Decoded with the same literal that Button1_Click uses when it encodes.
        TwitPass.Text = DecodePassword(ShowTwitPassword, "__NowTunes")

    End Sub

    ''' <summary>
    ''' Returns the stored text, or Def when the section, key or file is missing, so callers always
    ''' get a string.
    ''' </summary>
    Function GetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Def As String, ByVal ININame As String) As String
        ' Values longer than 1023 characters come back cut short, because the buffer holds 1024
        ' including the terminator. A protected password takes some 300.
        Dim sb As New StringBuilder(1024)
        Dim Ret As UInteger
        Ret = GetPrivateProfileString(Section, KEY, Def, sb, Convert.ToUInt32(sb.Capacity), ININame)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns True when WritePrivateProfileString reports success. A missing section or key is
    ''' created by that call.
    ''' </summary>
    Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean
        Dim Ret As Long
        Ret = WritePrivateProfileString(Section, KEY, Value, ININame)
        Return Ret <> 0
    End Function

    ''' <summary>
    ''' A form shown with ShowDialog is hidden rather than disposed when it closes, so it is
    ''' disposed here once the dialog returns.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Form3 As New Form3
        Form3.ShowDialog(Me)
        Form3.Dispose()
    End Sub

    ''' <summary>
    ''' Stores Left and Top under Set1PosX and Set1PosY, the keys Form2_Load reads. The Long values
    ''' are implicitly converted to text.
    ''' </summary>
    Private Sub Form2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim TopValue1 As Long
        Dim LeftValue1 As Long

        LeftValue1 = Me.Left
        TopValue1 = Me.Top

        SetINIValue("Window", "Set1PosX", LeftValue1, GetAppPath() & "NowTunes.ini")
        SetINIValue("Window", "Set1PosY", TopValue1, GetAppPath() & "NowTunes.ini")

    End Sub

    ''' <summary>
    ''' Runs only after the user answers Yes. FileInfo.Delete does nothing when NPlist.dat is
    ''' absent, and Form1's list_count is reset so it agrees with the cleared file.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        If MsgBox("これまでのプレイリストを全て初期化します。よろしいですか？", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

            Dim delFile As New FileInfo(GetAppPath() & "NPlist.dat")
            delFile.Delete()
            Form1.list_count = 0

        End If

    End Sub

    ''' <summary>
    ''' Keeps NonUploadVal editable only while its checkbox is ticked, as Form2_Load does.
    ''' </summary>
    Private Sub NonUploadCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NonUploadCheck.CheckedChanged

        If NonUploadCheck.Checked = True Then
            NonUploadVal.Enabled = True
        Else
            NonUploadVal.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The dialog is disposed after it closes, for the same reason as in Button3_Click.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim Form4 As New Form4
        Form4.ShowDialog(Me)
        Form4.Dispose()

    End Sub

    ''' <summary>
    ''' Mirrors the UploadWaitUse handling in Form2_Load for UpWaitVal.
    ''' </summary>
    Private Sub UpWaitCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpWaitCheck.CheckedChanged

        If UpWaitCheck.Checked = True Then
            UpWaitVal.Enabled = True
        Else
            UpWaitVal.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' RadioButton1 and RadioButton2 each set AmazonText from their own state. Whichever of them
    ''' fires, the box ends up enabled only when RadioButton1 is selected.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged

        If RadioButton1.Checked = True Then
            AmazonText.Enabled = True
        Else
            AmazonText.Enabled = False
        End If

    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged

        If RadioButton2.Checked = True Then
            AmazonText.Enabled = False
        Else
            AmazonText.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables the FTP server, user, password, path and active-mode controls together,
    ''' the same way as the matching block in Form2_Load.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        If CheckBox1.Checked = True Then
            ServerText.Enabled = True
            UserText.Enabled = True
            PassText.Enabled = True
            PathText.Enabled = True
            ActiveFTPCheck.Enabled = True
        Else
            ServerText.Enabled = False
            UserText.Enabled = False
            PassText.Enabled = False
            PathText.Enabled = False
            ActiveFTPCheck.Enabled = False
        End If

    End Sub
End Class
