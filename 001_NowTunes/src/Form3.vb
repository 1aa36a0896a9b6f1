' Provides a settings window for the PNG display: a base image path, which of song, album, artist,
' rating and artwork are shown, and their positions, maximum lengths, shadows, fonts and colours.
' It also holds a substitute image for missing artwork. Form3_Load reads every value from
' NowTunes.ini through GetINIValue, with a built-in default for each key, and pushes the values
' into the controls; Button8_Click reads the controls back and writes each key through
' SetINIValue. The four preview labels hold the font state that the font buttons edit and that
' saving copies to the file. The CheckedChanged handlers keep each group's inputs in step with its
' checkbox, and Form3_Closing stores the window position that Form3_Load restores next time.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class Form3

    ''' <summary>
    ''' ANSI binding to the kernel32 profile reader. It copies the value into the caller's
    ''' StringBuilder, truncating it to fit nSize, and copies lpDefault instead when the section or
    ''' key is missing. Strings pass through the system code page, so characters that page cannot
    ''' represent do not survive a round trip.
    ''' </summary>
    Public Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
        ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
        ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInt32, ByVal lpFileName As String) As UInt32

    ''' <summary>
    ''' ANSI binding to the kernel32 profile writer. It creates the file, section or key as needed
    ''' and returns zero on failure, which SetINIValue turns into False.
    ''' </summary>
    Public Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, _
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム Designer で必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Opens FontDialog1 preloaded with SongLabel's current face, size and colour, and on OK copies
    ''' the choice back to SongLabel. Button8_Click later reads that label to save SongFontName,
    ''' SongFontSize and SongFontColor, so the label is the only place the chosen song font is held
    ''' until saving.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click

        'フォント設定
        Dim doFont As FontDialog = Me.FontDialog1
        Dim nName As String
        Dim nSize As Single

        '色選択で色が変更できるようにする
        doFont.ShowColor = True

        'フォント設定ダイアログのサイズを指定する
        doFont.MinSize = 4
        ' The dialog offers only sizes from 4 to 72, so sizes picked here stay in that range;
        ' Form3_Load applies no such limit to sizes it reads from the file.
        doFont.MaxSize = 72

        nName = Me.SongLabel.Font.Name
        nSize = Me.SongLabel.Font.Size

        ' Only the face and size are carried into the dialog, and the style is forced to Regular.
        doFont.Font = New Drawing.Font(nName, nSize, Drawing.FontStyle.Regular)
        '現在の色をデフォルトにする
        doFont.Color = Me.SongLabel.ForeColor

        'ダイアログを表示する
        If doFont.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The result is rebuilt with Regular style, so any bold, italic, underline or
            ' strikeout chosen in the dialog is dropped and never reaches the label or the INI
            ' file.
            Dim drawFont As New System.Drawing.Font(doFont.Font.Name, doFont.Font.Size, Drawing.FontStyle.Regular)

            'フォント名表示
            Me.SongLabel.Text = doFont.Font.Name

            'フォント設定を反映する
            Me.SongLabel.Font = drawFont
            '色を反映する
            Me.SongLabel.ForeColor = doFont.Color
        End If
    End Sub

    ''' <summary>
    ''' Reads one value into a 256-character buffer; longer values come back truncated to fit. A
    ''' missing section or key yields Def, so callers always get a string. For example,
    ''' GetINIValue("PNG", "SongX", "39", path) returns "39" until SongX has been saved. A key that
    ''' exists with an empty value returns an empty string, not Def.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, ByVal KEY As String, _
                                ByVal Def As String, ByVal ININame As String) As String
        Dim sSize As UInt32

        Dim Buf As New System.Text.StringBuilder(256)
        'INIファイルから読み込む
        sSize = GetPrivateProfileString(Section, KEY, Def, Buf, Convert.ToUInt32(Buf.Capacity), ININame)
        GetINIValue = Buf.ToString
    End Function

    ''' <summary>
    ''' Writes one key and returns True when the API reports nonzero. Value is stored verbatim as
    ''' text, so callers convert numbers and colours to strings first.
    ''' </summary>
    Public Function SetINIValue(ByVal Section As String, ByVal KEY As String, _
                                ByVal Value As String, ByVal ININame As String) As Boolean
        Dim ret As Long

        ret = WritePrivateProfileString(Section, KEY, Value, ININame)
        Return ret <> 0
    End Function

    ''' <summary>
    ''' Artist counterpart of Button2_Click. It edits ArtistLabel through FontDialog2 with the same
    ''' 4 to 72 range and the same Regular-only result.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        'フォント設定
        Dim doFont2 As FontDialog = Me.FontDialog2
        Dim nName As String
        Dim nSize As Single

        '色選択で色が変更できるようにする
        doFont2.ShowColor = True

        'フォント設定ダイアログのサイズを指定する
        doFont2.MinSize = 4
        doFont2.MaxSize = 72

        nName = Me.ArtistLabel.Font.Name
        nSize = Me.ArtistLabel.Font.Size

        doFont2.Font = New Drawing.Font(nName, nSize, Drawing.FontStyle.Regular)
        '現在の色をデフォルトにする
        doFont2.Color = Me.ArtistLabel.ForeColor

        'ダイアログを表示する
        If doFont2.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' As in Button2_Click, any style picked in the dialog is discarded here.
            Dim drawFont As New System.Drawing.Font(doFont2.Font.Name, doFont2.Font.Size, Drawing.FontStyle.Regular)

            'フォント名表示
            Me.ArtistLabel.Text = doFont2.Font.Name

            'フォント設定を反映する
            Me.ArtistLabel.Font = drawFont
            '色を反映する
            Me.ArtistLabel.ForeColor = doFont2.Color
        End If
    End Sub

    ''' <summary>
    ''' Album counterpart of Button2_Click, working on AlbumLabel through FontDialog3.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button6.Click
        'フォント設定
        Dim doFont3 As FontDialog = Me.FontDialog3
        Dim nName As String
        Dim nSize As Single

        '色選択で色が変更できるようにする
        doFont3.ShowColor = True

        'フォント設定ダイアログのサイズを指定する
        doFont3.MinSize = 4
        doFont3.MaxSize = 72

        nName = Me.AlbumLabel.Font.Name
        nSize = Me.AlbumLabel.Font.Size

        doFont3.Font = New Drawing.Font(nName, nSize, Drawing.FontStyle.Regular)
        '現在の色をデフォルトにする
        doFont3.Color = Me.AlbumLabel.ForeColor

        'ダイアログを表示する
        If doFont3.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim drawFont As New System.Drawing.Font(doFont3.Font.Name, doFont3.Font.Size, Drawing.FontStyle.Regular)

            'フォント名表示
            Me.AlbumLabel.Text = doFont3.Font.Name

            'フォント設定を反映する
            Me.AlbumLabel.Font = drawFont
            '色を反映する
            Me.AlbumLabel.ForeColor = doFont3.Color
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick the base PNG and only fills PNGText; nothing reaches the INI file until
    ''' Button8_Click saves. OpenFileDialog1 is shared with Button3_Click, so every property is set
    ''' again here rather than relying on whatever the other button left behind.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim openFileDlg As OpenFileDialog = Me.OpenFileDialog1

        'ダイアログボックスのタイトル
        openFileDlg.Title = "NowTunes [ベースPNGファイル]"

        'はじめに表示するフォルダ
        openFileDlg.InitialDirectory = GetAppPath()

        'デフォルトファイル名
        openFileDlg.FileName = "basemini_g.png"

        'はじめに表示される拡張子の設定
        openFileDlg.Filter = _
            "PNGファイル|*.png|すべてのファイル|*.*"

        'ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
        openFileDlg.RestoreDirectory = True

        '1つのファイルのみ選択
        openFileDlg.Multiselect = False

        '存在しないファイル名を指定した場合、エラーメッセージ表示
        openFileDlg.CheckFileExists = True
        '存在しないパスを指定した場合、エラーメッセージ表示
        openFileDlg.CheckPathExists = True

        'ダイアログを表示する
        If openFileDlg.ShowDialog() = DialogResult.OK Then
            ' FileName holds the full path of the chosen file, which is what the PNGFName key
            ' stores.
            Me.PNGText.Text = openFileDlg.FileName
        End If
    End Sub

    ''' <summary>
    ''' Saves the whole form to the "PNG" section of NowTunes.ini with one WritePrivateProfileString
    ''' call per key. The order is: paths, the display and shadow flags as "0" or "1", positions and
    ''' maximum lengths, then the font name, size and colour of each preview label. Each write
    ''' stands alone, so a failure partway leaves the earlier keys already written. A checkbox value
    ''' is saved even when the control is disabled, so a hidden item keeps its shadow setting.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim nResult As Boolean

        ' PNGText is written as typed, even when empty. Form3_Load substitutes basemini_g.png only
        ' when the key is absent, so an empty saved path loads back as empty.
        nResult = SetINIValue("PNG", "PNGFName", Me.PNGText.Text, GetAppPath() & "NowTunes.ini")

        '曲名
        If Me.SongCheck.Checked = False Then
            ' A flag becomes "0" only when the box is unchecked. Form3_Load treats any other
            ' stored text as checked.
            nResult = SetINIValue("PNG", "SongDisp", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "SongDisp", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アルバム
        If Me.AlbumCheck.Checked = False Then
            nResult = SetINIValue("PNG", "AlbumDisp", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "AlbumDisp", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アーティスト
        If Me.ArtistCheck.Checked = False Then
            nResult = SetINIValue("PNG", "ArtistDisp", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtistDisp", "1", GetAppPath() & "NowTunes.ini")
        End If


        'レート
        If Me.RateCheck.Checked = False Then
            nResult = SetINIValue("PNG", "RateDisp", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "RateDisp", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アートワーク
        If Me.ArtworkCheck.Checked = False Then
            nResult = SetINIValue("PNG", "ArtworkDisp", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtworkDisp", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アートワーク縦横比保持
        If Me.ArtworkAutoSize.Checked = False Then
            nResult = SetINIValue("PNG", "ArtworkAutoSize", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtworkAutoSize", "1", GetAppPath() & "NowTunes.ini")
        End If

        '曲名影
        If Me.SongShadow.Checked = False Then
            nResult = SetINIValue("PNG", "SongShadow", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "SongShadow", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アルバム影
        If Me.AlbumShadow.Checked = False Then
            nResult = SetINIValue("PNG", "AlbumShadow", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "AlbumShadow", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アーティスト
        If Me.ArtistShadow.Checked = False Then
            nResult = SetINIValue("PNG", "ArtistShadow", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtistShadow", "1", GetAppPath() & "NowTunes.ini")
        End If

        '評価の影
        If Me.RateShadow.Checked = False Then
            nResult = SetINIValue("PNG", "RateShadow", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "RateShadow", "1", GetAppPath() & "NowTunes.ini")
        End If

        'アートワークが存在しない場合に代替画像を利用する
        If Me.CheckBox1.Checked = False Then
            nResult = SetINIValue("PNG", "ArtworkReplace", "0", GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtworkReplace", "1", GetAppPath() & "NowTunes.ini")
        End If

        '代替画像ファイル名
        nResult = SetINIValue("PNG", "ReplaceFName", Me.TextBox1.Text, GetAppPath() & "NowTunes.ini")

        '曲名 X
        If IsNumeric(Me.SongX.Text) Then
            ' IsNumeric accepts any text Visual Basic can convert to a number, so "12.5" or " 30"
            ' is stored unchanged. Only text such as "abc" or an empty box is replaced, here by
            ' 25.
            nResult = SetINIValue("PNG", "SongX", Me.SongX.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "SongX", "25", GetAppPath() & "NowTunes.ini")
        End If

        '曲名 Y
        If IsNumeric(Me.SongY.Text) Then
            nResult = SetINIValue("PNG", "SongY", Me.SongY.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "SongY", "9", GetAppPath() & "NowTunes.ini")
        End If

        '曲　最大文字数
        If IsNumeric(Me.SongMax.Text) Then
            nResult = SetINIValue("PNG", "SongMax", Me.SongMax.Text, GetAppPath() & "NowTunes.ini")
        Else
            ' A non-numeric maximum length is saved as 0.
            nResult = SetINIValue("PNG", "SongMax", "0", GetAppPath() & "NowTunes.ini")
        End If

        'アルバム　X
        If IsNumeric(Me.AlbumX.Text) Then
            nResult = SetINIValue("PNG", "AlbumX", Me.AlbumX.Text, GetAppPath() & "NowTunes.ini")
        Else
            ' The fallbacks written on save are separate from the defaults Form3_Load uses for a
            ' missing key. An unreadable AlbumX is written as 95 here, while a missing AlbumX
            ' loads as 73.
            nResult = SetINIValue("PNG", "AlbumX", "95", GetAppPath() & "NowTunes.ini")
        End If

        'アルバム　Y
        If IsNumeric(Me.AlbumY.Text) Then
            nResult = SetINIValue("PNG", "AlbumY", Me.AlbumY.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "AlbumY", "38", GetAppPath() & "NowTunes.ini")
        End If

        'アルバム　最大文字数
        If IsNumeric(Me.AlbumMax.Text) Then
            nResult = SetINIValue("PNG", "AlbumMax", Me.AlbumMax.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "AlbumMax", "0", GetAppPath() & "NowTunes.ini")
        End If

        'アーティスト X
        If IsNumeric(Me.ArtistX.Text) Then
            nResult = SetINIValue("PNG", "ArtistX", Me.ArtistX.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtistX", "40", GetAppPath() & "NowTunes.ini")
        End If

        'アーティスト Y
        If IsNumeric(Me.ArtistY.Text) Then
            nResult = SetINIValue("PNG", "ArtistY", Me.ArtistY.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtistY", "27", GetAppPath() & "NowTunes.ini")
        End If

        'アーティスト　最大文字数
        If IsNumeric(Me.ArtistMax.Text) Then
            nResult = SetINIValue("PNG", "ArtistMax", Me.ArtistMax.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtistMax", "0", GetAppPath() & "NowTunes.ini")
        End If

        '評価 X
        If IsNumeric(Me.RateX.Text) Then
            nResult = SetINIValue("PNG", "RateX", Me.RateX.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "RateX", "50", GetAppPath() & "NowTunes.ini")
        End If

        '評価 Y
        If IsNumeric(Me.RateY.Text) Then
            nResult = SetINIValue("PNG", "RateY", Me.RateY.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "RateY", "38", GetAppPath() & "NowTunes.ini")
        End If

        '評価　最大文字数
        If IsNumeric(Me.RateMax.Text) Then
            nResult = SetINIValue("PNG", "RateMax", Me.RateMax.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "RateMax", "0", GetAppPath() & "NowTunes.ini")
        End If

        'アートワーク　X
        If IsNumeric(Me.ArtworkX.Text) Then
            nResult = SetINIValue("PNG", "ArtworkX", Me.ArtworkX.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtworkX", "2", GetAppPath() & "NowTunes.ini")
        End If

        'アートワーク　Y
        If IsNumeric(Me.ArtworkY.Text) Then
            nResult = SetINIValue("PNG", "ArtworkY", Me.ArtworkY.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtworkY", "2", GetAppPath() & "NowTunes.ini")
        End If

        'アートワーク　幅
        If IsNumeric(Me.ArtworkWidth.Text) Then
            nResult = SetINIValue("PNG", "ArtworkWidth", Me.ArtworkWidth.Text, GetAppPath() & "NowTunes.ini")
        Else
            ' Artwork width and height each fall back to 10 when their boxes hold non-numeric
            ' text, while Form3_Load uses 32 for a missing key.
            nResult = SetINIValue("PNG", "ArtworkWidth", "10", GetAppPath() & "NowTunes.ini")
        End If

        'アートワーク　高さ
        If IsNumeric(Me.ArtworkHeight.Text) Then
            nResult = SetINIValue("PNG", "ArtworkHeight", Me.ArtworkHeight.Text, GetAppPath() & "NowTunes.ini")
        Else
            nResult = SetINIValue("PNG", "ArtworkHeight", "10", GetAppPath() & "NowTunes.ini")
        End If


        '曲名フォント名
        nResult = SetINIValue("PNG", "SongFontName", Me.SongLabel.Font.Name, GetAppPath() & "NowTunes.ini")

        '曲名フォントサイズ
        nResult = SetINIValue("PNG", "SongFontSize", CStr(Me.SongLabel.Font.Size), GetAppPath() & "NowTunes.ini")
        '曲名文字色
        nResult = SetINIValue("PNG", "SongFontColor", ColorTranslator.ToHtml(Me.SongLabel.ForeColor), GetAppPath() & "NowTunes.ini")

        'アルバムフォント名
        nResult = SetINIValue("PNG", "AlbumFontName", Me.AlbumLabel.Font.Name, GetAppPath() & "NowTunes.ini")
        'アルバムフォントサイズ
        nResult = SetINIValue("PNG", "AlbumFontSize", CStr(Me.AlbumLabel.Font.Size), GetAppPath() & "NowTunes.ini")
        'アルバム文字色
        nResult = SetINIValue("PNG", "AlbumFontColor", ColorTranslator.ToHtml(Me.AlbumLabel.ForeColor), GetAppPath() & "NowTunes.ini")


        'アーティストフォント名
        nResult = SetINIValue("PNG", "ArtistFontName", Me.ArtistLabel.Font.Name, GetAppPath() & "NowTunes.ini")
        'アーティストフォントサイズ
        nResult = SetINIValue("PNG", "ArtistFontSize", CStr(Me.ArtistLabel.Font.Size), GetAppPath() & "NowTunes.ini")
        'アーティスト文字色
        nResult = SetINIValue("PNG", "ArtistFontColor", ColorTranslator.ToHtml(Me.ArtistLabel.ForeColor), GetAppPath() & "NowTunes.ini")


        'レートフォント名
        nResult = SetINIValue("PNG", "RateFontName", Me.RateLabel.Font.Name, GetAppPath() & "NowTunes.ini")
        'レートフォントサイズ
        nResult = SetINIValue("PNG", "RateFontSize", CStr(Me.RateLabel.Font.Size), GetAppPath() & "NowTunes.ini")
        'レート文字色
        nResult = SetINIValue("PNG", "RateFontColor", ColorTranslator.ToHtml(Me.RateLabel.ForeColor), GetAppPath() & "NowTunes.ini")

    End Sub

    ''' <summary>
    ''' Populates the form from NowTunes.ini before it is shown: the window position from the
    ''' "Window" section, then every "PNG" key. Each key is read with its own default, so a missing
    ''' file still yields a complete form. Each group's enabled and read-only state is set directly
    ''' here as well as in the CheckedChanged handlers, because setting Checked raises
    ''' CheckedChanged only when the value actually changes.
    ''' </summary>
    Private Sub Form3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim nLeft As String
        Dim nTop As String
        Dim SongDisp As String
        Dim AlbumDisp As String
        Dim ArtistDisp As String
        Dim RateDisp As String
        Dim ArtworkDisp As String
        Dim ArtworkAutoSize As String
        Dim SongShadow As String
        Dim AlbumShadow As String
        Dim ArtistShadow As String
        Dim RateShadow As String
        Dim ArtworkReplace As String
        Dim SongFontName As String
        Dim SongFontSize As Single
        Dim AlbumFontName As String
        Dim AlbumFontSize As Single
        Dim ArtistFontName As String
        Dim ArtistFontSize As Single
        Dim RateFontName As String
        Dim RateFontSize As Single


        ' Set2PosX and Set2PosY are written by Form3_Closing. When either key is missing, the text
        ' "200" or "150" comes back and passes the IsNumeric checks below.
        nLeft = GetINIValue("Window", "Set2PosX", "200", GetAppPath() & "NowTunes.ini")
        nTop = GetINIValue("Window", "Set2PosY", "150", GetAppPath() & "NowTunes.ini")

        'ウィンドウの位置設定
        If IsNumeric(nTop) Then
            ' Only non-numeric stored text reaches the Else branches, which use 200 for Top and
            ' 150 for Left. A value such as "1e3" passes IsNumeric and becomes 1000.
            Me.Top = CLng(nTop)
        Else
            Me.Top = CInt(200)
        End If

        If IsNumeric(nLeft) Then
            Me.Left = CLng(nLeft)
        Else
            Me.Left = CInt(150)
        End If

        'PNGファイルの更新
        Me.PNGText.Text = GetINIValue("PNG", "PNGFName", GetAppPath() & "basemini_g.png", GetAppPath() & "NowTunes.ini")

        '曲名、アルバム、アーティスト、レート表示非表示
        SongShadow = GetINIValue("PNG", "SongShadow", "1", GetAppPath() & "NowTunes.ini")
        ' Any stored value other than "0", such as "1", "yes" or an empty string, checks the box.
        ' SongShadow defaults to on, while the other three shadows default to off.
        If SongShadow = "0" Then
            Me.SongShadow.Checked = False
        Else
            Me.SongShadow.Checked = True
        End If
        AlbumShadow = GetINIValue("PNG", "AlbumShadow", "0", GetAppPath() & "NowTunes.ini")
        If AlbumShadow = "0" Then
            Me.AlbumShadow.Checked = False
        Else
            Me.AlbumShadow.Checked = True
        End If
        ArtistShadow = GetINIValue("PNG", "ArtistShadow", "0", GetAppPath() & "NowTunes.ini")
        If ArtistShadow = "0" Then
            Me.ArtistShadow.Checked = False
        Else
            Me.ArtistShadow.Checked = True
        End If
        RateShadow = GetINIValue("PNG", "RateShadow", "0", GetAppPath() & "NowTunes.ini")
        If RateShadow = "0" Then
            Me.RateShadow.Checked = False
        Else
            Me.RateShadow.Checked = True
        End If

        ' ArtworkReplace decides whether the substitute-image path can be edited and browsed.
        ' CheckBox1_CheckedChanged keeps the same pairing afterwards.
        ArtworkReplace = GetINIValue("PNG", "ArtworkReplace", "0", GetAppPath() & "NowTunes.ini")
        If ArtworkReplace = "0" Then
            Me.CheckBox1.Checked = False
            Me.TextBox1.ReadOnly = True
            Me.Button3.Enabled = False
        Else
            Me.CheckBox1.Checked = True
            Me.TextBox1.ReadOnly = False
            Me.Button3.Enabled = True
        End If
        ' The path is loaded even when substitution is off, so it is kept and written again by
        ' Button8_Click.
        Me.TextBox1.Text = GetINIValue("PNG", "ReplaceFName", GetAppPath() & "noimage.png", GetAppPath() & "NowTunes.ini")

        ' SongDisp gates the whole song group. When it is "0", the coordinates and maximum length
        ' become read-only, the shadow checkbox and font button are disabled, and the SongLabel
        ' preview is hidden. This mirrors SongCheck_CheckedChanged. SongShadow.Checked, set above,
        ' stays as loaded even while the box is disabled.
        SongDisp = GetINIValue("PNG", "SongDisp", "1", GetAppPath() & "NowTunes.ini")
        If SongDisp = "0" Then
            Me.SongCheck.Checked = False
            Me.SongX.ReadOnly = True
            Me.SongY.ReadOnly = True
            Me.SongMax.ReadOnly = True
            Me.SongShadow.Enabled = False
            Me.Button2.Enabled = False
            Me.SongLabel.Visible = False
        Else
            Me.SongCheck.Checked = True
            Me.SongX.ReadOnly = False
            Me.SongY.ReadOnly = False
            Me.SongMax.ReadOnly = False
            Me.SongShadow.Enabled = True
            Me.Button2.Enabled = True
            Me.SongLabel.Visible = True
        End If
        ' Album group, with the same gating as the song group and Button6 as its font button.
        AlbumDisp = GetINIValue("PNG", "AlbumDisp", "1", GetAppPath() & "NowTunes.ini")

        If AlbumDisp = "0" Then
            Me.AlbumCheck.Checked = False
            Me.AlbumX.ReadOnly = True
            Me.AlbumY.ReadOnly = True
            Me.AlbumMax.ReadOnly = True
            Me.AlbumShadow.Enabled = False
            Me.Button6.Enabled = False
            Me.AlbumLabel.Visible = False
        Else
            Me.AlbumCheck.Checked = True
            Me.AlbumX.ReadOnly = False
            Me.AlbumY.ReadOnly = False
            Me.AlbumMax.ReadOnly = False
            Me.AlbumShadow.Enabled = True
            Me.Button6.Enabled = True
            Me.AlbumLabel.Visible = True
        End If

        ' Artist group, with the same gating and Button4 as its font button.
        ArtistDisp = GetINIValue("PNG", "ArtistDisp", "1", GetAppPath() & "NowTunes.ini")
        If ArtistDisp = "0" Then
            Me.ArtistCheck.Checked = False
            Me.ArtistX.ReadOnly = True
            Me.ArtistY.ReadOnly = True
            Me.ArtistMax.ReadOnly = True
            Me.ArtistShadow.Enabled = False
            Me.Button4.Enabled = False
            Me.ArtistLabel.Visible = False
        Else
            Me.ArtistCheck.Checked = True
            Me.ArtistX.ReadOnly = False
            Me.ArtistY.ReadOnly = False
            Me.ArtistMax.ReadOnly = False
            Me.ArtistShadow.Enabled = True
            Me.Button4.Enabled = True
            Me.ArtistLabel.Visible = True
        End If

        ' The rating group uses RateFont as its font button.
        RateDisp = GetINIValue("PNG", "RateDisp", "1", GetAppPath() & "NowTunes.ini")
        If RateDisp = "0" Then
            Me.RateCheck.Checked = False
            Me.RateX.ReadOnly = True
            Me.RateY.ReadOnly = True
            Me.RateMax.ReadOnly = True
            Me.RateShadow.Enabled = False
            Me.RateFont.Enabled = False
            Me.RateLabel.Visible = False
        Else
            Me.RateCheck.Checked = True
            Me.RateX.ReadOnly = False
            Me.RateY.ReadOnly = False
            Me.RateMax.ReadOnly = False
            Me.RateShadow.Enabled = True
            Me.RateFont.Enabled = True
            Me.RateLabel.Visible = True
        End If

        ' The artwork group has no preview label, so only its four boxes and the aspect-ratio
        ' checkbox are toggled.
        ArtworkDisp = GetINIValue("PNG", "ArtworkDisp", "1", GetAppPath() & "NowTunes.ini")
        If ArtworkDisp = "0" Then
            Me.ArtworkCheck.Checked = False
            Me.ArtworkX.ReadOnly = True
            Me.ArtworkY.ReadOnly = True
            Me.ArtworkWidth.ReadOnly = True
            Me.ArtworkHeight.ReadOnly = True
            Me.ArtworkAutoSize.Enabled = False
        Else
            Me.ArtworkCheck.Checked = True
            Me.ArtworkX.ReadOnly = False
            Me.ArtworkY.ReadOnly = False
            Me.ArtworkWidth.ReadOnly = False
            Me.ArtworkHeight.ReadOnly = False
            Me.ArtworkAutoSize.Enabled = True
        End If

        ' The checked state is restored whatever ArtworkDisp holds; disabling the box above does
        ' not clear it.
        ArtworkAutoSize = GetINIValue("PNG", "ArtworkAutoSize", "1", GetAppPath() & "NowTunes.ini")
        If ArtworkAutoSize = "0" Then
            Me.ArtworkAutoSize.Checked = False
        Else
            Me.ArtworkAutoSize.Checked = True
        End If

        '曲名　位置
        Me.SongX.Text = GetINIValue("PNG", "SongX", "39", GetAppPath() & "NowTunes.ini")
        ' Position and length values go into the text boxes as stored, with no numeric check.
        ' Validation happens only when Button8_Click saves them.
        Me.SongY.Text = GetINIValue("PNG", "SongY", "8", GetAppPath() & "NowTunes.ini")

        '曲　最大文字数
        Me.SongMax.Text = GetINIValue("PNG", "SongMax", "22", GetAppPath() & "NowTunes.ini")

        'アルバム　位置
        Me.AlbumX.Text = GetINIValue("PNG", "AlbumX", "73", GetAppPath() & "NowTunes.ini")
        Me.AlbumY.Text = GetINIValue("PNG", "AlbumY", "43", GetAppPath() & "NowTunes.ini")

        'アルバム　最大文字数
        Me.AlbumMax.Text = GetINIValue("PNG", "AlbumMax", "16", GetAppPath() & "NowTunes.ini")

        'アーティスト　位置
        Me.ArtistX.Text = GetINIValue("PNG", "ArtistX", "44", GetAppPath() & "NowTunes.ini")
        Me.ArtistY.Text = GetINIValue("PNG", "ArtistY", "26", GetAppPath() & "NowTunes.ini")

        'アーティスト　最大文字数
        Me.ArtistMax.Text = GetINIValue("PNG", "ArtistMax", "18", GetAppPath() & "NowTunes.ini")

        '評価　配置
        Me.RateX.Text = GetINIValue("PNG", "RateX", "18", GetAppPath() & "NowTunes.ini")
        Me.RateY.Text = GetINIValue("PNG", "RateY", "40", GetAppPath() & "NowTunes.ini")

        '評価　最大文字数
        Me.RateMax.Text = GetINIValue("PNG", "RateMax", "0", GetAppPath() & "NowTunes.ini")

        'アートワーク　位置＆サイズ
        Me.ArtworkX.Text = GetINIValue("PNG", "ArtworkX", "6", GetAppPath() & "NowTunes.ini")
        Me.ArtworkY.Text = GetINIValue("PNG", "ArtworkY", "6", GetAppPath() & "NowTunes.ini")
        Me.ArtworkWidth.Text = GetINIValue("PNG", "ArtworkWidth", "32", GetAppPath() & "NowTunes.ini")
        Me.ArtworkHeight.Text = GetINIValue("PNG", "ArtworkHeight", "32", GetAppPath() & "NowTunes.ini")

        '曲　フォント
        SongFontName = GetINIValue("PNG", "SongFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        ' CSng converts with the current culture, matching the CStr that Button8_Click used to
        ' write the size. Stored text that is not a number makes CSng throw an
        ' InvalidCastException here, and the rest of the load stops.
        SongFontSize = CSng(GetINIValue("PNG", "SongFontSize", "12", GetAppPath() & "NowTunes.ini"))
        ' The label shows its own font name, so it serves as a sample of the loaded font.
        Me.SongLabel.Text = SongFontName
        ' A family name that no installed font matches still produces a Font, because GDI+
        ' substitutes a default family.
        Me.SongLabel.Font = New Drawing.Font(SongFontName, SongFontSize, Drawing.FontStyle.Regular)
        ' FromHtml accepts both "#RRGGBB" and colour names, which covers what
        ' ColorTranslator.ToHtml wrote on save. White is used when the key is missing.
        Me.SongLabel.ForeColor = ColorTranslator.FromHtml(GetINIValue("PNG", "SongFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))

        'アルバム　フォント
        AlbumFontName = GetINIValue("PNG", "AlbumFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        AlbumFontSize = CSng(GetINIValue("PNG", "AlbumFontSize", "11", GetAppPath() & "NowTunes.ini"))
        Me.AlbumLabel.Text = AlbumFontName
        Me.AlbumLabel.Font = New Drawing.Font(AlbumFontName, AlbumFontSize, Drawing.FontStyle.Regular)
        Me.AlbumLabel.ForeColor = ColorTranslator.FromHtml(GetINIValue("PNG", "AlbumFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))

        'アーティスト　フォント
        ArtistFontName = GetINIValue("PNG", "ArtistFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        ArtistFontSize = CSng(GetINIValue("PNG", "ArtistFontSize", "11", GetAppPath() & "NowTunes.ini"))
        Me.ArtistLabel.Text = ArtistFontName
        Me.ArtistLabel.Font = New Drawing.Font(ArtistFontName, ArtistFontSize, Drawing.FontStyle.Regular)
        Me.ArtistLabel.ForeColor = ColorTranslator.FromHtml(GetINIValue("PNG", "ArtistFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))

        'レート　フォント
        RateFontName = GetINIValue("PNG", "RateFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        ' The rating font defaults to 8 points, while the text fields default to 12 or 11.
        RateFontSize = CSng(GetINIValue("PNG", "RateFontSize", "8", GetAppPath() & "NowTunes.ini"))
        Me.RateLabel.Text = RateFontName
        Me.RateLabel.Font = New Drawing.Font(RateFontName, RateFontSize, Drawing.FontStyle.Regular)
        Me.RateLabel.ForeColor = ColorTranslator.FromHtml(GetINIValue("PNG", "RateFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))


    End Sub

    ''' <summary>
    ''' Keeps the song group's inputs editable only while SongCheck is ticked, and shows or hides
    ''' the SongLabel preview to match. Form3_Load applies the same state on startup, since this
    ''' handler does not run when the loaded value equals the designer's initial one.
    ''' </summary>
    Private Sub SongCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SongCheck.CheckedChanged

        If Me.SongCheck.Checked = True Then
            Me.SongX.ReadOnly = False
            Me.SongY.ReadOnly = False
            Me.SongMax.ReadOnly = False
            Me.SongShadow.Enabled = True
            Me.Button2.Enabled = True
            Me.SongLabel.Visible = True
        Else
            Me.SongX.ReadOnly = True
            Me.SongY.ReadOnly = True
            Me.SongMax.ReadOnly = True
            Me.SongShadow.Enabled = False
            Me.Button2.Enabled = False
            Me.SongLabel.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Artist counterpart of SongCheck_CheckedChanged, toggling the artist inputs, Button4 and
    ''' ArtistLabel together.
    ''' </summary>
    Private Sub ArtistCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ArtistCheck.CheckedChanged
        If Me.ArtistCheck.Checked = True Then
            Me.ArtistX.ReadOnly = False
            Me.ArtistY.ReadOnly = False
            Me.ArtistMax.ReadOnly = False
            Me.ArtistShadow.Enabled = True
            Me.Button4.Enabled = True
            Me.ArtistLabel.Visible = True
        Else
            Me.ArtistX.ReadOnly = True
            Me.ArtistY.ReadOnly = True
            Me.ArtistMax.ReadOnly = True
            Me.ArtistShadow.Enabled = False
            Me.Button4.Enabled = False
            Me.ArtistLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Album counterpart, toggling the album inputs, Button6 and AlbumLabel together.
    ''' </summary>
    Private Sub AlbumCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AlbumCheck.CheckedChanged
        If Me.AlbumCheck.Checked = True Then
            Me.AlbumX.ReadOnly = False
            Me.AlbumY.ReadOnly = False
            Me.AlbumMax.ReadOnly = False
            Me.AlbumShadow.Enabled = True
            Me.Button6.Enabled = True
            Me.AlbumLabel.Visible = True
        Else
            Me.AlbumX.ReadOnly = True
            Me.AlbumY.ReadOnly = True
            Me.AlbumMax.ReadOnly = True
            Me.AlbumShadow.Enabled = False
            Me.Button6.Enabled = False
            Me.AlbumLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rating counterpart, toggling the rating inputs, RateFont and RateLabel together.
    ''' </summary>
    Private Sub RateCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RateCheck.CheckedChanged
        If Me.RateCheck.Checked = True Then
            Me.RateX.ReadOnly = False
            Me.RateY.ReadOnly = False
            Me.RateMax.ReadOnly = False
            Me.RateShadow.Enabled = True
            Me.RateFont.Enabled = True
            Me.RateLabel.Visible = True
        Else
            Me.RateX.ReadOnly = True
            Me.RateY.ReadOnly = True
            Me.RateMax.ReadOnly = True
            Me.RateShadow.Enabled = False
            Me.RateFont.Enabled = False
            Me.RateLabel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rating counterpart of Button2_Click, editing RateLabel through FontDialog4.
    ''' </summary>
    Private Sub RateFont_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RateFont.Click
        'フォント設定
        Dim doFont4 As FontDialog = Me.FontDialog4
        Dim nName As String
        Dim nSize As Single

        '色選択で色が変更できるようにする
        doFont4.ShowColor = True

        'フォント設定ダイアログのサイズを指定する
        doFont4.MinSize = 4
        doFont4.MaxSize = 72

        nName = Me.RateLabel.Font.Name
        nSize = Me.RateLabel.Font.Size

        doFont4.Font = New Drawing.Font(nName, nSize, Drawing.FontStyle.Regular)
        '現在の色をデフォルトにする
        doFont4.Color = Me.RateLabel.ForeColor

        'ダイアログを表示する
        If doFont4.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' As in the other font handlers, only the face and size are kept.
            Dim drawFont As New System.Drawing.Font(doFont4.Font.Name, doFont4.Font.Size, Drawing.FontStyle.Regular)

            'フォント名表示
            Me.RateLabel.Text = doFont4.Font.Name

            'フォント設定を反映する
            Me.RateLabel.Font = drawFont
            '色を反映する
            Me.RateLabel.ForeColor = doFont4.Color
        End If
    End Sub

    ''' <summary>
    ''' Toggles the artwork position and size boxes and the aspect-ratio checkbox; the
    ''' substitute-image controls follow CheckBox1 separately.
    ''' </summary>
    Private Sub ArtworkCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArtworkCheck.CheckedChanged
        If Me.ArtworkCheck.Checked = True Then
            Me.ArtworkX.ReadOnly = False
            Me.ArtworkY.ReadOnly = False
            Me.ArtworkWidth.ReadOnly = False
            Me.ArtworkHeight.ReadOnly = False
            Me.ArtworkAutoSize.Enabled = True
        Else
            Me.ArtworkX.ReadOnly = True
            Me.ArtworkY.ReadOnly = True
            Me.ArtworkWidth.ReadOnly = True
            Me.ArtworkHeight.ReadOnly = True
            Me.ArtworkAutoSize.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Runs as the form closes and saves only its screen position to the "Window" section. Other
    ''' settings reach the file only through Button8_Click, so edits made without saving are not
    ''' written.
    ''' </summary>
    Private Sub Form3_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim nLeft As Long
        Dim nTop As Long
        Dim nResult As Boolean

        ' Left and Top are screen coordinates in pixels, and CStr writes them as plain integers
        ' such as "200". Form3_Load reads them back through IsNumeric and CLng.
        nLeft = Me.Left
        nTop = Me.Top

        'ウィンドウの位置設定
        nResult = SetINIValue("Window", "Set2PosX", CStr(nLeft), GetAppPath() & "NowTunes.ini")
        nResult = SetINIValue("Window", "Set2PosY", CStr(nTop), GetAppPath() & "NowTunes.ini")

    End Sub

    ''' <summary>
    ''' Only the editability of the substitute path follows this checkbox; TextBox1 keeps its text
    ''' either way.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If Me.CheckBox1.Checked = True Then
            Me.TextBox1.ReadOnly = False
            Me.Button3.Enabled = True
        Else
            Me.TextBox1.ReadOnly = True
            Me.Button3.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same shared-dialog procedure as Button1_Click, but it proposes noimage.png and fills
    ''' TextBox1, which Button8_Click saves as ReplaceFName.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim openFileDlg As OpenFileDialog = Me.OpenFileDialog1

        'ダイアログボックスのタイトル
        openFileDlg.Title = "NowTunes [アートワーク代替PNGファイル]"

        'はじめに表示するフォルダ
        openFileDlg.InitialDirectory = GetAppPath()

        'デフォルトファイル名
        openFileDlg.FileName = "noimage.png"

        'はじめに表示される拡張子の設定
        openFileDlg.Filter = _
            "PNGファイル|*.png|すべてのファイル|*.*"

        'ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
        openFileDlg.RestoreDirectory = True

        '1つのファイルのみ選択
        openFileDlg.Multiselect = False

        '存在しないファイル名を指定した場合、エラーメッセージ表示
        openFileDlg.CheckFileExists = True
        '存在しないパスを指定した場合、エラーメッセージ表示
        openFileDlg.CheckPathExists = True

        'ダイアログを表示する
        If openFileDlg.ShowDialog() = DialogResult.OK Then
            ' Only the text box changes here; the path reaches the INI file on the next save.
            Me.TextBox1.Text = openFileDlg.FileName
        End If
    End Sub

End Class
