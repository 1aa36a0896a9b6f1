<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.ServerText = New System.Windows.Forms.TextBox
        Me.UserText = New System.Windows.Forms.TextBox
        Me.PassText = New System.Windows.Forms.TextBox
        Me.PathText = New System.Windows.Forms.TextBox
        Me.HtmlText = New System.Windows.Forms.TextBox
        Me.AmazonText = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.PNGText = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.PlaylistText = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.PlayListMax = New System.Windows.Forms.NumericUpDown
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ActiveFTPCheck = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ArtSaveCheck = New System.Windows.Forms.CheckBox
        Me.ArtGetCheck = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.Button5 = New System.Windows.Forms.Button
        Me.NonUploadVal = New System.Windows.Forms.NumericUpDown
        Me.NonUploadCheck = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.UpWaitCheck = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.UpWaitVal = New System.Windows.Forms.NumericUpDown
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TwitUser = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.TwitPass = New System.Windows.Forms.TextBox
        CType(Me.PlayListMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.NonUploadVal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        CType(Me.UpWaitVal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "FTPサーバ名"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(16, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "FTPユーザ名"
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(16, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "パスワード"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(16, 160)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(144, 16)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "FTP格納パス"
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(8, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(176, 16)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "ジャンプ用htmlファイル名"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(8, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(120, 16)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "AmazonアソシエイトID"
        '
        'ServerText
        '
        Me.ServerText.Location = New System.Drawing.Point(16, 56)
        Me.ServerText.Name = "ServerText"
        Me.ServerText.Size = New System.Drawing.Size(184, 19)
        Me.ServerText.TabIndex = 1
        '
        'UserText
        '
        Me.UserText.Location = New System.Drawing.Point(16, 96)
        Me.UserText.Name = "UserText"
        Me.UserText.Size = New System.Drawing.Size(160, 19)
        Me.UserText.TabIndex = 2
        '
        'PassText
        '
        Me.PassText.Location = New System.Drawing.Point(16, 136)
        Me.PassText.Name = "PassText"
        Me.PassText.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PassText.Size = New System.Drawing.Size(160, 19)
        Me.PassText.TabIndex = 3
        '
        'PathText
        '
        Me.PathText.Location = New System.Drawing.Point(16, 176)
        Me.PathText.Name = "PathText"
        Me.PathText.Size = New System.Drawing.Size(160, 19)
        Me.PathText.TabIndex = 4
        '
        'HtmlText
        '
        Me.HtmlText.Location = New System.Drawing.Point(24, 88)
        Me.HtmlText.Name = "HtmlText"
        Me.HtmlText.Size = New System.Drawing.Size(160, 19)
        Me.HtmlText.TabIndex = 3
        '
        'AmazonText
        '
        Me.AmazonText.Location = New System.Drawing.Point(8, 32)
        Me.AmazonText.Name = "AmazonText"
        Me.AmazonText.Size = New System.Drawing.Size(104, 19)
        Me.AmazonText.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(219, 599)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 24)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(315, 599)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(88, 24)
        Me.Button2.TabIndex = 12
        Me.Button2.Text = "Cancel"
        '
        'PNGText
        '
        Me.PNGText.Location = New System.Drawing.Point(8, 40)
        Me.PNGText.Name = "PNGText"
        Me.PNGText.Size = New System.Drawing.Size(160, 19)
        Me.PNGText.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "アップロード画像ファイル名"
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button3.Location = New System.Drawing.Point(96, 72)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(88, 24)
        Me.Button3.TabIndex = 1
        Me.Button3.Text = "画像詳細設定"
        '
        'PlaylistText
        '
        Me.PlaylistText.Location = New System.Drawing.Point(8, 40)
        Me.PlaylistText.Name = "PlaylistText"
        Me.PlaylistText.Size = New System.Drawing.Size(160, 19)
        Me.PlaylistText.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(8, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 16)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "プレイリストhtmlファイル名"
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button4.Location = New System.Drawing.Point(72, 128)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(112, 24)
        Me.Button4.TabIndex = 4
        Me.Button4.Text = "プレイリストをクリア"
        '
        'Label9
        '
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(8, 72)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 16)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "履歴曲数"
        '
        'PlayListMax
        '
        Me.PlayListMax.Location = New System.Drawing.Point(80, 72)
        Me.PlayListMax.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PlayListMax.Name = "PlayListMax"
        Me.PlayListMax.Size = New System.Drawing.Size(56, 19)
        Me.PlayListMax.TabIndex = 2
        Me.PlayListMax.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ActiveFTPCheck)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 224)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "FTP"
        '
        'ActiveFTPCheck
        '
        Me.ActiveFTPCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ActiveFTPCheck.Location = New System.Drawing.Point(8, 192)
        Me.ActiveFTPCheck.Name = "ActiveFTPCheck"
        Me.ActiveFTPCheck.Size = New System.Drawing.Size(152, 16)
        Me.ActiveFTPCheck.TabIndex = 0
        Me.ActiveFTPCheck.Text = "アクティブモードで接続"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.PNGText)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(216, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(192, 104)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "ｱｯﾌﾟﾛｰﾄﾞ画像"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.AmazonText)
        Me.GroupBox3.Controls.Add(Me.ArtSaveCheck)
        Me.GroupBox3.Controls.Add(Me.ArtGetCheck)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(8, 416)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(200, 120)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Amazon"
        '
        'ArtSaveCheck
        '
        Me.ArtSaveCheck.Location = New System.Drawing.Point(8, 88)
        Me.ArtSaveCheck.Name = "ArtSaveCheck"
        Me.ArtSaveCheck.Size = New System.Drawing.Size(184, 24)
        Me.ArtSaveCheck.TabIndex = 2
        Me.ArtSaveCheck.Text = "取得画像をアートワークに登録"
        '
        'ArtGetCheck
        '
        Me.ArtGetCheck.Location = New System.Drawing.Point(8, 56)
        Me.ArtGetCheck.Name = "ArtGetCheck"
        Me.ArtGetCheck.Size = New System.Drawing.Size(184, 24)
        Me.ArtGetCheck.TabIndex = 1
        Me.ArtGetCheck.Text = "ジャケットを検索して取得"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.GroupBox7)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.PlaylistText)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.PlayListMax)
        Me.GroupBox4.Controls.Add(Me.Button4)
        Me.GroupBox4.Controls.Add(Me.Button5)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(216, 128)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(192, 224)
        Me.GroupBox4.TabIndex = 8
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "プレイリスト"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.RadioButton3)
        Me.GroupBox7.Controls.Add(Me.RadioButton4)
        Me.GroupBox7.Location = New System.Drawing.Point(16, 160)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(168, 56)
        Me.GroupBox7.TabIndex = 5
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "文字コード"
        '
        'RadioButton3
        '
        Me.RadioButton3.Location = New System.Drawing.Point(16, 24)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(72, 24)
        Me.RadioButton3.TabIndex = 0
        Me.RadioButton3.Text = "ShiftJIS"
        '
        'RadioButton4
        '
        Me.RadioButton4.Location = New System.Drawing.Point(88, 24)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(72, 24)
        Me.RadioButton4.TabIndex = 1
        Me.RadioButton4.Text = "UTF-8"
        '
        'Button5
        '
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button5.Location = New System.Drawing.Point(72, 96)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(112, 24)
        Me.Button5.TabIndex = 3
        Me.Button5.Text = "表示項目設定"
        '
        'NonUploadVal
        '
        Me.NonUploadVal.Location = New System.Drawing.Point(128, 64)
        Me.NonUploadVal.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NonUploadVal.Name = "NonUploadVal"
        Me.NonUploadVal.Size = New System.Drawing.Size(56, 19)
        Me.NonUploadVal.TabIndex = 2
        '
        'NonUploadCheck
        '
        Me.NonUploadCheck.Location = New System.Drawing.Point(8, 16)
        Me.NonUploadCheck.Name = "NonUploadCheck"
        Me.NonUploadCheck.Size = New System.Drawing.Size(160, 40)
        Me.NonUploadCheck.TabIndex = 0
        Me.NonUploadCheck.Text = "一定以下のマイレート曲はアップロードしない"
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(32, 64)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 16)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "制限マイレート値"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.NonUploadCheck)
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.NonUploadVal)
        Me.GroupBox5.Controls.Add(Me.UpWaitCheck)
        Me.GroupBox5.Controls.Add(Me.Label11)
        Me.GroupBox5.Controls.Add(Me.UpWaitVal)
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Location = New System.Drawing.Point(8, 248)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(200, 160)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "アップロード制限"
        '
        'UpWaitCheck
        '
        Me.UpWaitCheck.Location = New System.Drawing.Point(8, 88)
        Me.UpWaitCheck.Name = "UpWaitCheck"
        Me.UpWaitCheck.Size = New System.Drawing.Size(152, 40)
        Me.UpWaitCheck.TabIndex = 3
        Me.UpWaitCheck.Text = "一定時間が経過するまでアップロードしない"
        '
        'Label11
        '
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(32, 136)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 16)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "制限時間(秒)"
        '
        'UpWaitVal
        '
        Me.UpWaitVal.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.UpWaitVal.Location = New System.Drawing.Point(128, 136)
        Me.UpWaitVal.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.UpWaitVal.Name = "UpWaitVal"
        Me.UpWaitVal.Size = New System.Drawing.Size(56, 19)
        Me.UpWaitVal.TabIndex = 5
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.RadioButton1)
        Me.GroupBox6.Controls.Add(Me.RadioButton2)
        Me.GroupBox6.Controls.Add(Me.Label6)
        Me.GroupBox6.Controls.Add(Me.HtmlText)
        Me.GroupBox6.Location = New System.Drawing.Point(216, 360)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(192, 120)
        Me.GroupBox6.TabIndex = 9
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "リンク先"
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(8, 16)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(96, 16)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.Text = "Amazon.co.jp"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(8, 40)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(112, 16)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Text = "iTMS Japan"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(16, 8)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(48, 24)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "FTP"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Label13)
        Me.GroupBox8.Controls.Add(Me.TwitPass)
        Me.GroupBox8.Controls.Add(Me.Label12)
        Me.GroupBox8.Controls.Add(Me.TwitUser)
        Me.GroupBox8.Location = New System.Drawing.Point(219, 488)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(188, 105)
        Me.GroupBox8.TabIndex = 10
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Twitter"
        '
        'Label12
        '
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(21, 22)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(120, 16)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "ユーザー名"
        '
        'TwitUser
        '
        Me.TwitUser.Location = New System.Drawing.Point(21, 38)
        Me.TwitUser.Name = "TwitUser"
        Me.TwitUser.Size = New System.Drawing.Size(104, 19)
        Me.TwitUser.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(21, 64)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(120, 16)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "パスワード"
        '
        'TwitPass
        '
        Me.TwitPass.Location = New System.Drawing.Point(21, 80)
        Me.TwitPass.Name = "TwitPass"
        Me.TwitPass.Size = New System.Drawing.Size(104, 19)
        Me.TwitPass.TabIndex = 5
        Me.TwitPass.UseSystemPasswordChar = True
        '
        'Form2
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(418, 635)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ServerText)
        Me.Controls.Add(Me.UserText)
        Me.Controls.Add(Me.PassText)
        Me.Controls.Add(Me.PathText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form2"
        Me.Text = "NowTunes [設定]"
        CType(Me.PlayListMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        CType(Me.NonUploadVal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.UpWaitVal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ServerText As System.Windows.Forms.TextBox
    Friend WithEvents UserText As System.Windows.Forms.TextBox
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents PathText As System.Windows.Forms.TextBox
    Friend WithEvents HtmlText As System.Windows.Forms.TextBox
    Friend WithEvents AmazonText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents PNGText As System.Windows.Forms.TextBox
    Friend WithEvents PlaylistText As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents PlayListMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents NonUploadVal As System.Windows.Forms.NumericUpDown
    Friend WithEvents NonUploadCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents UpWaitCheck As System.Windows.Forms.CheckBox
    Friend WithEvents UpWaitVal As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents ActiveFTPCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents ArtSaveCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ArtGetCheck As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TwitPass As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TwitUser As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
End Class
