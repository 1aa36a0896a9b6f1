Imports System.IO

''' <summary>
''' N4 settings (Form2), N5 image settings (Form3), N6 playlist column settings (Form4).
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsDialogWritesAllOnOkAndFormOneReloadsThem()
        ' With no ini file, the dialog shows its defaults, which the first assertions check.
        Fresh()
        Using form As Form1 = Open(New Form1)
            ' The action is registered before the click that opens the modal dialog, because that
            ' click blocks until the dialog closes; the timer then runs the action inside the
            ' dialog's message loop.
            OnDialog(Sub(d)
                         Dim dialog As Form2 = CType(d, Form2)
                         Assert.True(dialog.CheckBox1.Checked)
                         Assert.Equal(100D, dialog.PlayListMax.Value)
                         dialog.ServerText.Text = "127.0.0.1"
                         dialog.UserText.Text = "user"
                         dialog.PassText.Text = "ftp pass"
                         dialog.PathText.Text = "/音楽"
                         dialog.HtmlText.Text = "now.html"
                         dialog.PlaylistText.Text = "list.html"
                         dialog.PNGText.Text = "now.png"
                         dialog.PlayListMax.Value = 20
                         dialog.AmazonText.Text = "tag-22"
                         dialog.ArtGetCheck.Checked = False
                         dialog.ArtSaveCheck.Checked = True
                         dialog.ActiveFTPCheck.Checked = True
                         dialog.NonUploadCheck.Checked = True
                         dialog.NonUploadVal.Value = 2
                         dialog.UpWaitCheck.Checked = True
                         dialog.UpWaitVal.Value = 10
                         dialog.RadioButton2.Checked = True
                         dialog.RadioButton4.Checked = True
                         dialog.TwitUser.Text = "tw"
                         dialog.TwitPass.Text = "tw pass"
                         ' Button1 is OK: it writes the settings and closes the dialog, which lets
                         ' the PerformClick call below return.
                         dialog.Button1.PerformClick()
                     End Sub)
            form.Button2.PerformClick()

            ' Each row holds section, key and the expected stored text; checkboxes and radio
            ' buttons are stored as 1 or 0, for example ArtGetCheck unchecked gives ArtWorkGet 0
            ' and RadioButton2 gives NotUse 1.
            For Each pair As String() In New String()() {
                New String() {"FTP", "Server", "127.0.0.1"}, New String() {"FTP", "UserName", "user"}, New String() {"FTP", "Path", "/音楽"},
                New String() {"FTP", "HtmlName", "now.html"}, New String() {"FTP", "PlaylistName", "list.html"}, New String() {"FTP", "PNGName", "now.png"},
                New String() {"FTP", "PlaylistMax", "20"}, New String() {"FTP", "FTPUse", "1"}, New String() {"FTP", "ActiveMode", "1"},
                New String() {"FTP", "NonUploadUse", "1"}, New String() {"FTP", "NonUploadRate", "2"}, New String() {"FTP", "UploadWaitUse", "1"},
                New String() {"FTP", "UploadWaitTime", "10"}, New String() {"Amazon", "AssociateID", "tag-22"}, New String() {"Amazon", "ArtWorkGet", "0"},
                New String() {"Amazon", "ArtWorkSave", "1"}, New String() {"Amazon", "NotUse", "1"}, New String() {"PlayList", "CharCode", "1"},
                New String() {"Twitter", "User", "tw"}}
                Assert.Equal(pair(2), ReadIni(pair(0), pair(1)))
            Next
            ' The password is not stored as typed; decoding with the key must give back the
            ' original text.
            Assert.NotEqual("ftp pass", ReadIni("FTP", "Password"))
            Assert.Equal("ftp pass", DecodePassword(ReadIni("FTP", "Password"), "__NowTunes"))
            Assert.Equal("tw pass", DecodePassword(ReadIni("Twitter", "Password"), "__NowTunes"))

            ' Form1 reloads the settings after the dialog
            Assert.Equal("127.0.0.1", form.ServerText)
            Assert.Equal("ftp pass", form.PassText)
            Assert.Equal(20, form.PlayListMax)
            Assert.True(form.FTPActiveMode)
            Assert.True(form.AmazonNotUse)
            Assert.Equal(2, form.NonUploadRateVal)
            Assert.Equal(10, form.UploadWaitTime)
            Assert.Equal(1, form.list_CharCode)
            Assert.False(form.ArtWorkGet)

            ' shown again on the next open; Cancel writes none
            OnDialog(Sub(d)
                         Dim dialog As Form2 = CType(d, Form2)
                         Assert.Equal("ftp pass", dialog.PassText.Text)
                         Assert.Equal("tw pass", dialog.TwitPass.Text)
                         Assert.Equal(2D, dialog.NonUploadVal.Value)
                         Assert.Equal(10D, dialog.UpWaitVal.Value)
                         Assert.True(dialog.RadioButton2.Checked)
                         ' The associate ID field stays disabled because RadioButton2 was saved as
                         ' chosen.
                         Assert.False(dialog.AmazonText.Enabled)
                         Assert.True(dialog.RadioButton4.Checked)
                         Assert.True(dialog.ActiveFTPCheck.Checked)
                         dialog.ServerText.Text = "changed"
                         ' Button2 is Cancel, so the changed server must not reach the file.
                         dialog.Button2.PerformClick()
                     End Sub)
            form.Button2.PerformClick()
            Assert.Equal("127.0.0.1", ReadIni("FTP", "Server"))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsCheckBoxesEnableTheirFields()
        Fresh()
        ' Open shows the dialog without a modal loop, so the test can change controls and check
        ' their enabled state directly.
        Using dialog As Form2 = Open(New Form2)
            Assert.False(dialog.NonUploadVal.Enabled)
            Assert.False(dialog.UpWaitVal.Enabled)
            ' Unchecking CheckBox1 must disable all five FTP fields together; checking it again
            ' enables them.
            dialog.CheckBox1.Checked = False
            For Each field As Control In New Control() {dialog.ServerText, dialog.UserText, dialog.PassText, dialog.PathText, dialog.ActiveFTPCheck}
                Assert.False(field.Enabled)
            Next
            dialog.CheckBox1.Checked = True
            Assert.True(dialog.ServerText.Enabled)
            dialog.NonUploadCheck.Checked = True
            Assert.True(dialog.NonUploadVal.Enabled)
            dialog.UpWaitCheck.Checked = True
            Assert.True(dialog.UpWaitVal.Enabled)
            dialog.RadioButton2.Checked = True
            ' RadioButton2 disables the associate ID field and RadioButton1 enables it again.
            Assert.False(dialog.AmazonText.Enabled)
            dialog.RadioButton1.Checked = True
            Assert.True(dialog.AmazonText.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ClearingThePlaylistDeletesTheHistory()
        Fresh()
        ' A history file with one entry and a count of 1 stand for an existing playlist.
        File.WriteAllText(ListFile, "no=1" & vbLf)
        Form1.list_count = 1
        Using dialog As Form2 = Open(New Form2)
            ' Answering No must leave the history file in place.
            Assert.Equal("これまでのプレイリストを全て初期化します。よろしいですか？", AnswerMessage(Sub() dialog.Button4.PerformClick(), DialogResult.No))
            Assert.True(File.Exists(ListFile))
            AnswerMessage(Sub() dialog.Button4.PerformClick(), DialogResult.Yes)
        End Using
        ' After Yes, the file is gone and the shared count, set through the class rather than an
        ' instance, is back to 0.
        Assert.False(File.Exists(ListFile))
        Assert.Equal(0, Form1.list_count)
    End Sub

    <Fact>
    Public Sub ImageSettingsAreSavedOnOkAndShownAgain()
        Fresh()
        Using dialog As Form3 = Open(New Form3)
            ' These checks are the defaults that appear when there is no ini file.
            Assert.True(dialog.SongShadow.Checked)
            Assert.False(dialog.RateShadow.Checked)
            Assert.Equal(GetAppPath() & "basemini_g.png", dialog.PNGText.Text)
            Assert.Equal(GetAppPath() & "noimage.png", dialog.TextBox1.Text)
            dialog.PNGText.Text = "/tmp/base.png"
            dialog.RateShadow.Checked = True
            dialog.SongShadow.Checked = False
            dialog.AlbumCheck.Checked = False
            ' Unchecking AlbumCheck makes the coordinate box read-only rather than disabled.
            Assert.True(dialog.AlbumX.ReadOnly)
            dialog.SongX.Text = "12"
            ' A non-numeric coordinate is not stored as typed; the test expects 38 in its place.
            dialog.RateY.Text = "not a number"
            dialog.ArtworkWidth.Text = "48"
            dialog.ArtworkAutoSize.Checked = False
            dialog.CheckBox1.Checked = True
            ' CheckBox1 enables Button3, the picker for the replacement image.
            Assert.True(dialog.Button3.Enabled)
            dialog.TextBox1.Text = "/tmp/replace.png"
            dialog.SongLabel.Font = New Font(dialog.SongLabel.Font.Name, 14)
            dialog.SongLabel.ForeColor = Color.Red
            ' Button8 saves every field under the PNG section and closes the dialog.
            dialog.Button8.PerformClick()
        End Using
        ' The font colour is stored by its name, Red, and the font size as a whole number.
        For Each pair As String() In New String()() {
            New String() {"PNGFName", "/tmp/base.png"}, New String() {"RateShadow", "1"}, New String() {"SongShadow", "0"}, New String() {"AlbumDisp", "0"},
            New String() {"SongX", "12"}, New String() {"RateY", "38"}, New String() {"ArtworkWidth", "48"}, New String() {"ArtworkAutoSize", "0"},
            New String() {"ArtworkReplace", "1"}, New String() {"ReplaceFName", "/tmp/replace.png"}, New String() {"SongFontSize", "14"}, New String() {"SongFontColor", "Red"}}
            Assert.Equal(pair(1), ReadIni("PNG", pair(0)))
        Next
        Using dialog As Form3 = Open(New Form3)
            Assert.True(dialog.RateShadow.Checked)
            Assert.False(dialog.AlbumCheck.Checked)
            Assert.Equal("12", dialog.SongX.Text)
            Assert.Equal(14.0F, dialog.SongLabel.Font.Size)
            Assert.Equal(Color.Red.ToArgb(), dialog.SongLabel.ForeColor.ToArgb())
            dialog.SongX.Text = "99"
            ' Button9 closes the dialog without saving, so SongX stays 12.
            dialog.Button9.PerformClick()
        End Using
        Assert.Equal("12", ReadIni("PNG", "SongX"))
    End Sub

    <Fact>
    Public Sub ColumnSettingsChooseWhatThePlaylistPageShows()
        Fresh()
        Using settings As Form2 = Open(New Form2)
            ' Form4 opens modally from Form2's Button5, so its action is registered before that
            ' click.
            OnDialog(Sub(d)
                         Dim dialog As Form4 = CType(d, Form4)
                         ' By default every column is shown except the fifth and the seventh.
                         Assert.Equal(New Boolean() {True, True, True, True, False, True, False},
                                      New CheckBox() {dialog.CheckBox1, dialog.CheckBox2, dialog.CheckBox3, dialog.CheckBox4, dialog.CheckBox5, dialog.CheckBox6, dialog.CheckBox7}.Select(Function(c) c.Checked).ToArray())
                         Assert.Equal("Song", dialog.ComboBox2.Text)
                         ' Index 3 is stored as Item00 = 3 and is shown again as Album when the
                         ' dialog reopens.
                         dialog.ComboBox1.SelectedIndex = 3
                         dialog.ComboBox2.SelectedIndex = 0
                         dialog.CheckBox3.Checked = False
                         dialog.CheckBox5.Checked = True
                         dialog.Button1.PerformClick()
                     End Sub)
            settings.Button5.PerformClick()
        End Using
        ' Disp keys count from zero, so CheckBox3 maps to Disp02 and CheckBox5 to Disp04.
        Assert.Equal("3", ReadIni("PlayList", "Item00"))
        Assert.Equal("0", ReadIni("PlayList", "Disp02"))
        Assert.Equal("1", ReadIni("PlayList", "Disp04"))
        Using dialog As Form4 = Open(New Form4)
            Assert.Equal("Album", dialog.ComboBox1.Text)
            Assert.False(dialog.CheckBox3.Checked)
            dialog.CheckBox1.Checked = False
            ' Cancelling after unchecking CheckBox1 must keep Disp00 at 1.
            dialog.Button2.PerformClick()
        End Using
        Assert.Equal("1", ReadIni("PlayList", "Disp00"))

        Using form As Form1 = Open(New Form1)
            ' One saved song gives the page a data row, so both the headers and a cell can be
            ' checked.
            form.SaveSongList("Album A", "Artist A", "One", "★", False, "Pop")
            form.SaveListHtml("list.html")
        End Using
        ' The page is decoded as Shift_JIS, the encoding the test expects the program to write.
        Dim page As String = File.ReadAllText(GetAppPath() & "list.html", System.Text.Encoding.GetEncoding("Shift_JIS"))
        Dim headers = System.Text.RegularExpressions.Regex.Matches(page, "<th class=""nowtunes_th"">(.*?)</th>").Cast(Of System.Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value)
        ' Five header cells, one for each checked column (CheckBox3 off, CheckBox5 on, CheckBox7
        ' off); the first is Album because ComboBox1 index 3 was chosen.
        Assert.Equal(New String() {"Album", "No.", "Album", "MyRate", "Date"}, headers.ToArray())
        ' The rating cell holds the star text exactly as it was passed to SaveSongList.
        Assert.Contains("<td class=""nowtunes_myrate"">★</td>", page)
    End Sub

End Class
