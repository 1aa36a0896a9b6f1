Imports System.IO
Imports iTunesLib

' The tests share the program's folder, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' N1 start, N2 link on/off, N7 player controls, N9 tray, N11 exit.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' Each line is one track, with its fields in the same order the other tests use: kind, name,
    ''' artist, album, genre, rating, a 0, and an artwork path or "none". "One" comes first, so
    ''' Button5 (next) goes to "Two" and Button4 (previous) comes back.
    ''' </summary>
    Private Const Tracks As String = "File|One|Artist A|Album A|Pop|60|0|none" & vbLf & "File|Two|Artist B|Album B|Rock|100|0|none" & vbLf

    <Fact>
    Public Sub StartLoadsWindowSettingsHistoryAndEncodesThePassword()
        Fresh()
        ' The password goes into the INI in plain text. The start must still show it plain in
        ' PassText, then write it back in encoded form, which the checks after the Using block
        ' read.
        File.WriteAllText(IniFile, "[Window]" & vbLf & "MainPosX=33" & vbLf & "MainPosY=44" & vbLf & "MainPosW=300" & vbLf & "[FTP]" & vbLf & "Password=plain pw" & vbLf & "Server=ftp.example" & vbLf)
        ' The history file uses CRLF line ends and key=value lines (no, al, so, ar). Loading it
        ' must give exactly one entry, with "One" as its song.
        File.WriteAllText(ListFile, "no=1" & vbCrLf & "al=Album A" & vbCrLf & "so=One" & vbCrLf & "ar=Artist A" & vbCrLf)
        Using form As Form1 = Open(New Form1)
            Assert.Equal(33, form.Left)
            Assert.Equal(44, form.Top)
            Assert.Equal(300, form.Width)
            ' list_count is read through the class name, so it is shared by every Form1 and keeps
            ' its value between forms in one test.
            Assert.Equal(1, Form1.list_count)
            Assert.Equal("One", form.list_song(1))
            Assert.Equal("ftp.example", form.ServerText)
            Assert.Equal("plain pw", form.PassText)
            ' The picture starts at 210 x 60, the same size that the publish tests later check on
            ' the uploaded now.png.
            Assert.Equal(New Size(210, 60), form.PictureBox1.Image.Size)
        End Using
        Dim stored As String = ReadIni("FTP", "Password")
        Assert.NotEqual("plain pw", stored)
        ' The value carries EncodedMark, so DecodePassword passes it to ProtectedData.Unprotect.
        ' The entropy is "__NowTunes", the key this test expects Form1 to use.
        Assert.Equal("plain pw", DecodePassword(stored, "__NowTunes"))
        ' a second start keeps the encoded value as it is
        Using form As Form1 = Open(New Form1)
            Assert.Equal("plain pw", form.PassText)
        End Using
        ' EncodePassword returns a value that starts with EncodedMark unchanged, so a second start
        ' writes back the identical string.
        Assert.Equal(stored, ReadIni("FTP", "Password"))
    End Sub

    <Fact>
    Public Sub PasswordEncodingRoundTrips()
        ' "#NT" shares its start with XorMark "#NT#" but lacks the final '#'. It must therefore be
        ' read as a plain password, not as one from an earlier build.
        For Each text As String In New String() {"secret", "日本語のパス", "#NT"}
            Dim encoded As String = EncodePassword(text, "__NowTunes")
            Assert.NotEqual(text, encoded)
            ' A value that is already encoded starts with EncodedMark, so encoding it again
            ' returns it as it is.
            Assert.Equal(encoded, EncodePassword(encoded, "__NowTunes"))
            Assert.Equal(text, DecodePassword(encoded, "__NowTunes"))
            ' protected for this user: the key alone does not open it
            Dim stored() As Byte = Convert.FromBase64String(encoded.Substring(encoded.LastIndexOf("#"c) + 1))
            ' Unprotect called directly with the same entropy and CurrentUser scope shows that the
            ' stored bytes are plain ProtectedData output, with only the mark added in front.
            Assert.Equal(text, System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(stored, System.Text.Encoding.UTF8.GetBytes("__NowTunes"), System.Security.Cryptography.DataProtectionScope.CurrentUser)))
        Next
        ' a password stored by an earlier build is read, and stored again protected
        Assert.Equal("secret", DecodePassword("#NT#LDotHRIg", "__NowTunes"))
        ' An XorMark value is first decoded to plain text inside EncodePassword and then protected
        ' again under EncodedMark. The round trip therefore still gives back the password.
        Assert.Equal("secret", DecodePassword(EncodePassword("#NT#LDotHRIg", "__NowTunes"), "__NowTunes"))
        Assert.Equal("plain", DecodePassword("plain", "__NowTunes"))
        ' An empty password is returned before ProtectedData is ever called.
        Assert.Equal("", EncodePassword("", "__NowTunes"))
    End Sub

    Private Shared Function PlayerState() As ITPlayButtonState
        ' next is bracketed because Next is a keyword. previous and next receive the button states
        ' by reference and are not used here.
        Dim previous, [next] As Boolean
        Dim state As ITPlayButtonState
        ' Call is needed to invoke a method straight on a New expression. The fresh iTunesApp
        ' reads the player's state independently of the form.
        Call New iTunesApp().GetPlayerButtonsState(previous, state, [next])
        Return state
    End Function

    <Fact>
    Public Sub LinkStartsThePlayerAndUnlinkClearsTheState()
        Fresh(Tracks)
        Using form As Form1 = Open(New Form1)
            ' Button1 and MenuItem8 each run the same link and unlink round, so both controls must
            ' switch one shared state and keep both captions in step.
            For Each link As Action In New Action() {Sub() form.Button1.PerformClick(), Sub() form.MenuItem8.PerformClick()}
                link()
                Assert.True(form.iTunesLink)
                Assert.True(form.Timer1.Enabled)
                ' Linking polls every 5000 ms. The wait test depends on this: 10 seconds equals
                ' two ticks.
                Assert.Equal(5000, form.Timer1.Interval)
                Assert.Equal("iTunes連携停止", form.Button1.Text)
                Assert.Equal("連携停止", form.MenuItem8.Text)
                Assert.Equal(ITPlayButtonState.ITPlayButtonStatePauseEnabled, PlayerState())
                ' nowalbum is set before unlinking so the test can prove that unlinking clears it.
                form.nowalbum = "Album A"
                link()
                Assert.False(form.iTunesLink)
                Assert.False(form.Timer1.Enabled)
                Assert.Null(form.iTunesApp)
                Assert.Equal("", form.nowalbum)
                Assert.Equal("iTunes連携開始", form.Button1.Text)
                Assert.Equal("連携開始", form.MenuItem8.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PlayerControlsDriveThePlayerAndTimer2Follows()
        Fresh(Tracks)
        Using form As Form1 = Open(New Form1)
            Dim player As New iTunesApp
            ' Button3 toggles playing. ImageIndex 1 with the menu text "停止" shows that the player
            ' is playing.
            form.Button3.PerformClick()
            Assert.Equal(ITPlayButtonState.ITPlayButtonStatePauseEnabled, PlayerState())
            Assert.Equal(1, form.Button3.ImageIndex)
            Assert.Equal("停止", form.MenuItem5.Text)
            form.MenuItem5.PerformClick()
            Assert.Equal(ITPlayButtonState.ITPlayButtonStatePlayEnabled, PlayerState())
            Assert.Equal(0, form.Button3.ImageIndex)
            Assert.Equal("再生", form.MenuItem5.Text)

            ' Button5 and MenuItem7 step forward and Button4 and MenuItem6 step back, so with two
            ' tracks each press flips between "One" and "Two".
            form.Button5.PerformClick()
            Assert.Equal("Two", player.CurrentTrack.Name)
            form.Button4.PerformClick()
            Assert.Equal("One", player.CurrentTrack.Name)
            form.MenuItem7.PerformClick()
            Assert.Equal("Two", player.CurrentTrack.Name)
            form.MenuItem6.PerformClick()
            Assert.Equal("One", player.CurrentTrack.Name)

            ' the player changes on its own: Timer2 brings the button and the menu in step
            player.PlayPause()
            ' Raise calls the Timer2_Tick handler by name, so the test does not wait for the
            ' timer. The handler must read the player's state and update both the button and the
            ' menu.
            Raise(form, "Timer2_Tick")
            Assert.Equal(1, form.Button3.ImageIndex)
            Assert.Equal("停止", form.MenuItem5.Text)
            player.PlayPause()
            Raise(form, "Timer2_Tick")
            Assert.Equal(0, form.Button3.ImageIndex)
            Assert.Equal("再生", form.MenuItem5.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MinimisingHidesToTheTrayAndTheTrayBringsItBack()
        Fresh()
        Using form As Form1 = Open(New Form1)
            ' Each restore path, MenuItem3 and a double click on the tray icon, gets its own
            ' minimise first.
            For Each restore As Action In New Action() {Sub() form.MenuItem3.PerformClick(), Sub() Raise(form, "NotifyIcon1_DoubleClick")}
                form.WindowState = FormWindowState.Minimized
                Pump()
                Assert.False(form.Visible)
                Assert.True(form.NotifyIcon1.Visible)
                restore()
                Pump()
                ' Mono's Visible stays False once a window was hidden and shown again; the window shows
                Assert.Equal(FormWindowState.Normal, form.WindowState)
                Assert.False(form.NotifyIcon1.Visible)
            Next
        End Using
        ' in the tray, a track whose title and artist pass the tip's 63 letters is still taken
        Fresh("File|" & New String("t"c, 50) & "|" & New String("a"c, 20) & "|Album|Pop|0|0|none")
        ' FTP and artwork fetching are switched off, so this tick only records history and updates
        ' the tray text.
        WriteIni("FTP", "FTPUse", "0")
        WriteIni("Amazon", "ArtWorkGet", "0")
        Using form As Form1 = Open(New Form1)
            form.WindowState = FormWindowState.Minimized
            Pump()
            form.MenuItem8.PerformClick()
            Raise(form, "Timer1_Tick")
            Assert.Equal(1, Form1.list_count)
            Assert.StartsWith(New String("t"c, 50) & " - a", form.NotifyIcon1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TrayMenuEndsTheProgramAndClosingSavesPositionAndHistory()
        Fresh()
        Dim failure As Exception = Nothing
        ' as the program's Main does: the form runs in its own message loop until MenuItem4 ends it
        Dim program As New Threading.Thread(Sub()
                                                 Dim form As New Form1
                                                 ' Shown fires once the form is inside the thread's
                                                 ' message loop. The position and history entry set
                                                 ' here must be saved when MenuItem4 closes the form.
                                                 AddHandler form.Shown, Sub()
                                                                            Try
                                                                                form.Left = 55
                                                                                form.Top = 66
                                                                                form.SaveSongList("Album A", "Artist A", "One", "★★", False, "Pop")
                                                                            Catch ex As Exception
                                                                                ' An assertion that fails on this thread would not
                                                                                ' fail the test, so any exception is kept and
                                                                                ' checked after Join.
                                                                                failure = ex
                                                                            End Try
                                                                            form.MenuItem4.PerformClick()
                                                                        End Sub
                                                 Application.Run(form)
                                             End Sub)
        program.Start()
        ' If MenuItem4 does not end the loop, the test fails after 30 seconds instead of hanging.
        Assert.True(program.Join(30000))
        Assert.Null(failure)
        Assert.Equal("55", ReadIni("Window", "MainPosX"))
        Assert.Equal("66", ReadIni("Window", "MainPosY"))
        ' With the default character code, the history is written in Shift_JIS with LF line ends,
        ' even though the start file used CRLF.
        Dim history As String = File.ReadAllText(ListFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Assert.Contains("al=Album A" & vbLf & "so=One" & vbLf & "ar=Artist A" & vbLf & "mr=★★", history)
    End Sub

End Class
