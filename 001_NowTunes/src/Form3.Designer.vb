Partial Class Form3
    Inherits System.Windows.Forms.Form

    'フォームは Dispose をオーバーライドして、コンポーネント一覧をクリーンアップします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents FontDialog2 As System.Windows.Forms.FontDialog
    Friend WithEvents FontDialog3 As System.Windows.Forms.FontDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents SongLabel As System.Windows.Forms.Label
    Friend WithEvents ArtistLabel As System.Windows.Forms.Label
    Friend WithEvents AlbumLabel As System.Windows.Forms.Label
    Friend WithEvents PNGText As System.Windows.Forms.TextBox
    Friend WithEvents SongShadow As System.Windows.Forms.CheckBox
    Friend WithEvents SongX As System.Windows.Forms.TextBox
    Friend WithEvents SongY As System.Windows.Forms.TextBox
    Friend WithEvents ArtistX As System.Windows.Forms.TextBox
    Friend WithEvents ArtistShadow As System.Windows.Forms.CheckBox
    Friend WithEvents ArtistY As System.Windows.Forms.TextBox
    Friend WithEvents AlbumShadow As System.Windows.Forms.CheckBox
    Friend WithEvents AlbumY As System.Windows.Forms.TextBox
    Friend WithEvents AlbumX As System.Windows.Forms.TextBox
    Friend WithEvents SongCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ArtistCheck As System.Windows.Forms.CheckBox
    Friend WithEvents AlbumCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SongMax As System.Windows.Forms.TextBox
    Friend WithEvents ArtistMax As System.Windows.Forms.TextBox
    Friend WithEvents AlbumMax As System.Windows.Forms.TextBox
    Friend WithEvents RateX As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents RateMax As System.Windows.Forms.TextBox
    Friend WithEvents RateShadow As System.Windows.Forms.CheckBox
    Friend WithEvents RateFont As System.Windows.Forms.Button
    Friend WithEvents RateLabel As System.Windows.Forms.Label
    Friend WithEvents RateCheck As System.Windows.Forms.CheckBox
    Friend WithEvents RateY As System.Windows.Forms.TextBox
    Friend WithEvents FontDialog4 As System.Windows.Forms.FontDialog
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ArtworkCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ArtworkX As System.Windows.Forms.TextBox
    Friend WithEvents ArtworkY As System.Windows.Forms.TextBox
    Friend WithEvents ArtworkWidth As System.Windows.Forms.TextBox
    Friend WithEvents ArtworkHeight As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ArtworkAutoSize As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form3))
        Me.PNGText = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SongCheck = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SongShadow = New System.Windows.Forms.CheckBox()
        Me.SongLabel = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.SongX = New System.Windows.Forms.TextBox()
        Me.SongY = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ArtistX = New System.Windows.Forms.TextBox()
        Me.ArtistShadow = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ArtistLabel = New System.Windows.Forms.Label()
        Me.ArtistY = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.AlbumShadow = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.AlbumLabel = New System.Windows.Forms.Label()
        Me.AlbumY = New System.Windows.Forms.TextBox()
        Me.AlbumX = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ArtistCheck = New System.Windows.Forms.CheckBox()
        Me.AlbumCheck = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SongMax = New System.Windows.Forms.TextBox()
        Me.ArtistMax = New System.Windows.Forms.TextBox()
        Me.AlbumMax = New System.Windows.Forms.TextBox()
        Me.RateX = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.RateMax = New System.Windows.Forms.TextBox()
        Me.RateShadow = New System.Windows.Forms.CheckBox()
        Me.RateFont = New System.Windows.Forms.Button()
        Me.RateLabel = New System.Windows.Forms.Label()
        Me.RateCheck = New System.Windows.Forms.CheckBox()
        Me.RateY = New System.Windows.Forms.TextBox()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.FontDialog2 = New System.Windows.Forms.FontDialog()
        Me.FontDialog3 = New System.Windows.Forms.FontDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.FontDialog4 = New System.Windows.Forms.FontDialog()
        Me.ArtworkX = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ArtworkCheck = New System.Windows.Forms.CheckBox()
        Me.ArtworkY = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ArtworkWidth = New System.Windows.Forms.TextBox()
        Me.ArtworkHeight = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.ArtworkAutoSize = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PNGText
        '
        Me.PNGText.Location = New System.Drawing.Point(8, 24)
        Me.PNGText.Name = "PNGText"
        Me.PNGText.Size = New System.Drawing.Size(160, 19)
        Me.PNGText.TabIndex = 0
        Me.PNGText.Text = ""
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(8, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 16)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "ベースPNGファイル名"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(176, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(64, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "参照..."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SongCheck)
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.SongShadow)
        Me.GroupBox1.Controls.Add(Me.SongLabel)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.SongX)
        Me.GroupBox1.Controls.Add(Me.SongY)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.ArtistX)
        Me.GroupBox1.Controls.Add(Me.ArtistShadow)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.ArtistLabel)
        Me.GroupBox1.Controls.Add(Me.ArtistY)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.AlbumShadow)
        Me.GroupBox1.Controls.Add(Me.Button6)
        Me.GroupBox1.Controls.Add(Me.AlbumLabel)
        Me.GroupBox1.Controls.Add(Me.AlbumY)
        Me.GroupBox1.Controls.Add(Me.AlbumX)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.ArtistCheck)
        Me.GroupBox1.Controls.Add(Me.AlbumCheck)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.SongMax)
        Me.GroupBox1.Controls.Add(Me.ArtistMax)
        Me.GroupBox1.Controls.Add(Me.AlbumMax)
        Me.GroupBox1.Controls.Add(Me.RateX)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.RateMax)
        Me.GroupBox1.Controls.Add(Me.RateShadow)
        Me.GroupBox1.Controls.Add(Me.RateFont)
        Me.GroupBox1.Controls.Add(Me.RateLabel)
        Me.GroupBox1.Controls.Add(Me.RateCheck)
        Me.GroupBox1.Controls.Add(Me.RateY)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 56)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(352, 304)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "フォント設定"
        '
        'SongCheck
        '
        Me.SongCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SongCheck.Location = New System.Drawing.Point(8, 24)
        Me.SongCheck.Name = "SongCheck"
        Me.SongCheck.Size = New System.Drawing.Size(72, 24)
        Me.SongCheck.TabIndex = 0
        Me.SongCheck.Text = "曲名"
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(296, 24)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(48, 24)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Font"
        '
        'SongShadow
        '
        Me.SongShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SongShadow.Location = New System.Drawing.Point(296, 56)
        Me.SongShadow.Name = "SongShadow"
        Me.SongShadow.Size = New System.Drawing.Size(40, 16)
        Me.SongShadow.TabIndex = 5
        Me.SongShadow.Text = "影"
        '
        'SongLabel
        '
        Me.SongLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SongLabel.Location = New System.Drawing.Point(104, 24)
        Me.SongLabel.Name = "SongLabel"
        Me.SongLabel.Size = New System.Drawing.Size(176, 24)
        Me.SongLabel.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(16, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 24)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "X"
        '
        'Label9
        '
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(88, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(16, 24)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "Y"
        '
        'SongX
        '
        Me.SongX.Location = New System.Drawing.Point(40, 56)
        Me.SongX.MaxLength = 4
        Me.SongX.Name = "SongX"
        Me.SongX.Size = New System.Drawing.Size(40, 19)
        Me.SongX.TabIndex = 2
        Me.SongX.Text = ""
        '
        'SongY
        '
        Me.SongY.Location = New System.Drawing.Point(104, 56)
        Me.SongY.MaxLength = 4
        Me.SongY.Name = "SongY"
        Me.SongY.Size = New System.Drawing.Size(40, 19)
        Me.SongY.TabIndex = 3
        Me.SongY.Text = ""
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button4.Location = New System.Drawing.Point(296, 96)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(48, 24)
        Me.Button4.TabIndex = 7
        Me.Button4.Text = "Font"
        '
        'ArtistX
        '
        Me.ArtistX.Location = New System.Drawing.Point(40, 128)
        Me.ArtistX.MaxLength = 4
        Me.ArtistX.Name = "ArtistX"
        Me.ArtistX.Size = New System.Drawing.Size(40, 19)
        Me.ArtistX.TabIndex = 8
        Me.ArtistX.Text = ""
        '
        'ArtistShadow
        '
        Me.ArtistShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtistShadow.Location = New System.Drawing.Point(296, 128)
        Me.ArtistShadow.Name = "ArtistShadow"
        Me.ArtistShadow.Size = New System.Drawing.Size(40, 16)
        Me.ArtistShadow.TabIndex = 11
        Me.ArtistShadow.Text = "影"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(88, 128)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 24)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Y"
        '
        'ArtistLabel
        '
        Me.ArtistLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtistLabel.Location = New System.Drawing.Point(104, 96)
        Me.ArtistLabel.Name = "ArtistLabel"
        Me.ArtistLabel.Size = New System.Drawing.Size(176, 24)
        Me.ArtistLabel.TabIndex = 11
        '
        'ArtistY
        '
        Me.ArtistY.Location = New System.Drawing.Point(104, 128)
        Me.ArtistY.MaxLength = 4
        Me.ArtistY.Name = "ArtistY"
        Me.ArtistY.Size = New System.Drawing.Size(40, 19)
        Me.ArtistY.TabIndex = 9
        Me.ArtistY.Text = ""
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(16, 128)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(24, 24)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "X"
        '
        'AlbumShadow
        '
        Me.AlbumShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AlbumShadow.Location = New System.Drawing.Point(296, 200)
        Me.AlbumShadow.Name = "AlbumShadow"
        Me.AlbumShadow.Size = New System.Drawing.Size(40, 16)
        Me.AlbumShadow.TabIndex = 17
        Me.AlbumShadow.Text = "影"
        '
        'Button6
        '
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button6.Location = New System.Drawing.Point(296, 168)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(48, 24)
        Me.Button6.TabIndex = 13
        Me.Button6.Text = "Font"
        '
        'AlbumLabel
        '
        Me.AlbumLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AlbumLabel.Location = New System.Drawing.Point(104, 168)
        Me.AlbumLabel.Name = "AlbumLabel"
        Me.AlbumLabel.Size = New System.Drawing.Size(176, 24)
        Me.AlbumLabel.TabIndex = 0
        '
        'AlbumY
        '
        Me.AlbumY.Location = New System.Drawing.Point(104, 200)
        Me.AlbumY.MaxLength = 4
        Me.AlbumY.Name = "AlbumY"
        Me.AlbumY.Size = New System.Drawing.Size(40, 19)
        Me.AlbumY.TabIndex = 15
        Me.AlbumY.Text = ""
        '
        'AlbumX
        '
        Me.AlbumX.Location = New System.Drawing.Point(40, 200)
        Me.AlbumX.MaxLength = 4
        Me.AlbumX.Name = "AlbumX"
        Me.AlbumX.Size = New System.Drawing.Size(40, 19)
        Me.AlbumX.TabIndex = 14
        Me.AlbumX.Text = ""
        '
        'Label12
        '
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(16, 200)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(24, 24)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "X"
        '
        'Label13
        '
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(88, 200)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(16, 24)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Y"
        '
        'ArtistCheck
        '
        Me.ArtistCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtistCheck.Location = New System.Drawing.Point(8, 96)
        Me.ArtistCheck.Name = "ArtistCheck"
        Me.ArtistCheck.TabIndex = 6
        Me.ArtistCheck.Text = "アーティスト名"
        '
        'AlbumCheck
        '
        Me.AlbumCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AlbumCheck.Location = New System.Drawing.Point(8, 160)
        Me.AlbumCheck.Name = "AlbumCheck"
        Me.AlbumCheck.TabIndex = 12
        Me.AlbumCheck.Text = "アルバム名"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(152, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 32)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "最大文字数 (0:制限なし)"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(152, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 24)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "最大文字数 (0:制限なし)"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(152, 200)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 24)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "最大文字数 (0:制限なし)"
        '
        'SongMax
        '
        Me.SongMax.Location = New System.Drawing.Point(232, 56)
        Me.SongMax.MaxLength = 4
        Me.SongMax.Name = "SongMax"
        Me.SongMax.Size = New System.Drawing.Size(40, 19)
        Me.SongMax.TabIndex = 4
        Me.SongMax.Text = ""
        '
        'ArtistMax
        '
        Me.ArtistMax.Location = New System.Drawing.Point(232, 128)
        Me.ArtistMax.MaxLength = 4
        Me.ArtistMax.Name = "ArtistMax"
        Me.ArtistMax.Size = New System.Drawing.Size(40, 19)
        Me.ArtistMax.TabIndex = 10
        Me.ArtistMax.Text = ""
        '
        'AlbumMax
        '
        Me.AlbumMax.Location = New System.Drawing.Point(232, 200)
        Me.AlbumMax.MaxLength = 4
        Me.AlbumMax.Name = "AlbumMax"
        Me.AlbumMax.Size = New System.Drawing.Size(40, 19)
        Me.AlbumMax.TabIndex = 16
        Me.AlbumMax.Text = ""
        '
        'RateX
        '
        Me.RateX.Location = New System.Drawing.Point(40, 272)
        Me.RateX.MaxLength = 4
        Me.RateX.Name = "RateX"
        Me.RateX.Size = New System.Drawing.Size(40, 19)
        Me.RateX.TabIndex = 20
        Me.RateX.Text = ""
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(16, 272)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 24)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "X"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(88, 272)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 24)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Y"
        '
        'Label11
        '
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(152, 272)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(72, 24)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "最大文字数 (0:制限なし)"
        '
        'RateMax
        '
        Me.RateMax.Location = New System.Drawing.Point(232, 272)
        Me.RateMax.MaxLength = 4
        Me.RateMax.Name = "RateMax"
        Me.RateMax.Size = New System.Drawing.Size(40, 19)
        Me.RateMax.TabIndex = 22
        Me.RateMax.Text = ""
        '
        'RateShadow
        '
        Me.RateShadow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateShadow.Location = New System.Drawing.Point(296, 272)
        Me.RateShadow.Name = "RateShadow"
        Me.RateShadow.Size = New System.Drawing.Size(40, 16)
        Me.RateShadow.TabIndex = 23
        Me.RateShadow.Text = "影"
        '
        'RateFont
        '
        Me.RateFont.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateFont.Location = New System.Drawing.Point(296, 240)
        Me.RateFont.Name = "RateFont"
        Me.RateFont.Size = New System.Drawing.Size(48, 24)
        Me.RateFont.TabIndex = 19
        Me.RateFont.Text = "Font"
        '
        'RateLabel
        '
        Me.RateLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateLabel.Location = New System.Drawing.Point(104, 240)
        Me.RateLabel.Name = "RateLabel"
        Me.RateLabel.Size = New System.Drawing.Size(176, 24)
        Me.RateLabel.TabIndex = 0
        '
        'RateCheck
        '
        Me.RateCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RateCheck.Location = New System.Drawing.Point(8, 232)
        Me.RateCheck.Name = "RateCheck"
        Me.RateCheck.TabIndex = 18
        Me.RateCheck.Text = "マイレート"
        '
        'RateY
        '
        Me.RateY.Location = New System.Drawing.Point(104, 272)
        Me.RateY.MaxLength = 4
        Me.RateY.Name = "RateY"
        Me.RateY.Size = New System.Drawing.Size(40, 19)
        Me.RateY.TabIndex = 21
        Me.RateY.Text = ""
        '
        'Button8
        '
        Me.Button8.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button8.Location = New System.Drawing.Point(192, 528)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(80, 24)
        Me.Button8.TabIndex = 9
        Me.Button8.Text = "OK"
        '
        'Button9
        '
        Me.Button9.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button9.Location = New System.Drawing.Point(280, 528)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(80, 24)
        Me.Button9.TabIndex = 10
        Me.Button9.Text = "Cancel"
        '
        'ArtworkX
        '
        Me.ArtworkX.Location = New System.Drawing.Point(128, 392)
        Me.ArtworkX.MaxLength = 4
        Me.ArtworkX.Name = "ArtworkX"
        Me.ArtworkX.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkX.TabIndex = 5
        Me.ArtworkX.Text = ""
        '
        'Label14
        '
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(168, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(16, 24)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Y"
        '
        'Label15
        '
        Me.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label15.Location = New System.Drawing.Point(104, 392)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(24, 24)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "X"
        '
        'ArtworkCheck
        '
        Me.ArtworkCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ArtworkCheck.Location = New System.Drawing.Point(16, 392)
        Me.ArtworkCheck.Name = "ArtworkCheck"
        Me.ArtworkCheck.TabIndex = 4
        Me.ArtworkCheck.Text = "アートワーク"
        '
        'ArtworkY
        '
        Me.ArtworkY.Location = New System.Drawing.Point(208, 392)
        Me.ArtworkY.MaxLength = 4
        Me.ArtworkY.Name = "ArtworkY"
        Me.ArtworkY.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkY.TabIndex = 6
        Me.ArtworkY.Text = ""
        '
        'Label16
        '
        Me.Label16.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label16.Location = New System.Drawing.Point(176, 424)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(32, 24)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "高さ"
        '
        'ArtworkWidth
        '
        Me.ArtworkWidth.Location = New System.Drawing.Point(128, 424)
        Me.ArtworkWidth.MaxLength = 4
        Me.ArtworkWidth.Name = "ArtworkWidth"
        Me.ArtworkWidth.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkWidth.TabIndex = 7
        Me.ArtworkWidth.Text = ""
        '
        'ArtworkHeight
        '
        Me.ArtworkHeight.Location = New System.Drawing.Point(208, 424)
        Me.ArtworkHeight.MaxLength = 4
        Me.ArtworkHeight.Name = "ArtworkHeight"
        Me.ArtworkHeight.Size = New System.Drawing.Size(40, 19)
        Me.ArtworkHeight.TabIndex = 8
        Me.ArtworkHeight.Text = ""
        '
        'Label17
        '
        Me.Label17.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label17.Location = New System.Drawing.Point(104, 424)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(24, 24)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "幅"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        Me.GroupBox2.Controls.Add(Me.ArtworkAutoSize)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.CheckBox1)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 368)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(352, 152)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "アートワーク表示設定"
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button3.Location = New System.Drawing.Point(192, 112)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(64, 24)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "参照..."
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(24, 112)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(160, 19)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = ""
        '
        'ArtworkAutoSize
        '
        Me.ArtworkAutoSize.Location = New System.Drawing.Point(248, 40)
        Me.ArtworkAutoSize.Name = "ArtworkAutoSize"
        Me.ArtworkAutoSize.Size = New System.Drawing.Size(96, 40)
        Me.ArtworkAutoSize.TabIndex = 0
        Me.ArtworkAutoSize.Text = "画像の縦横比を保持する"
        '
        'CheckBox1
        '
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBox1.Location = New System.Drawing.Point(8, 88)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(232, 24)
        Me.CheckBox1.TabIndex = 1
        Me.CheckBox1.Text = "アートワークなしの場合に別画像を表示"
        '
        'Form3
        '
        Me.AcceptButton = Me.Button8
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.Button9
        Me.ClientSize = New System.Drawing.Size(370, 560)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PNGText)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.ArtworkX)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.ArtworkCheck)
        Me.Controls.Add(Me.ArtworkY)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.ArtworkWidth)
        Me.Controls.Add(Me.ArtworkHeight)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form3"
        Me.Text = "NowTunes [画像詳細設定]"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
