Imports System.IO
Imports System.Text

''' <summary>
''' N3 publish the track now playing, N8 open the pages, N10 post to Twitter: the program as a user runs
''' it, linked to the stand-in player, publishing to pyftpdlib and the web services replacement.
''' </summary>
Public Class PublishTests
    Implements IClassFixture(Of Services)

    ''' <summary>
    ''' xUnit shares one Services instance across every test in this class.
    ''' </summary>
    Private ReadOnly services As Services

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor runs before every test. It
    ''' deletes the earlier uploads so each test sees only the files it uploads itself.
    ''' </summary>
    Public Sub New(ByVal services As Services)
        Me.services = services
        For Each name As String In New String() {"now.png", "now.html", "list.html", "nowtunes.css"}
            File.Delete(services.Uploaded(name))
        Next
        ' The local stylesheet is deleted so that only the first test's own nowtunes.css can be
        ' uploaded.
        File.Delete(GetAppPath() & "nowtunes.css")
    End Sub

    ''' <summary>Settings as Form2 writes them, for publishing to the test servers.</summary>
    Private Shared Sub Publishing(ByVal tracks As String, Optional ByVal ftpUse As String = "1")
        ' The password is stored encoded with the "__NowTunes" key, as the start test expects.
        ' Passing ftpUse "0" lets a test run without any upload.
        Fresh(tracks)
        For Each pair As String() In New String()() {
            New String() {"FTP", "Server", "127.0.0.1"}, New String() {"FTP", "UserName", "nowtunes"}, New String() {"FTP", "Password", EncodePassword("secret", "__NowTunes")},
            New String() {"FTP", "Path", "/pub"}, New String() {"FTP", "HtmlName", "now.html"}, New String() {"FTP", "PlaylistName", "list.html"},
            New String() {"FTP", "PNGName", "now.png"}, New String() {"FTP", "FTPUse", ftpUse}, New String() {"Amazon", "AssociateID", "tag-22"},
            New String() {"PNG", "ArtworkReplace", "1"}}
            WriteIni(pair(0), pair(1), pair(2))
        Next
    End Sub

    Private Shared Function Pixel(ByVal file As String, ByVal x As Integer, ByVal y As Integer) As Integer
        ' The bytes are read into memory first so the Bitmap does not hold the file open while
        ' tests delete it. The &HFFFFFF mask drops alpha so only the RGB colour is compared.
        Using image As New Bitmap(New MemoryStream(IO.File.ReadAllBytes(file)))
            Return image.GetPixel(x, y).ToArgb() And &HFFFFFF
        End Using
    End Function

    Private Shared Function Rows(ByVal page As String) As Integer
        ' Data rows use the class nowtunes_tr0 or nowtunes_tr1, so this count is the number of
        ' listed songs.
        Return RegularExpressions.Regex.Matches(File.ReadAllText(page, Encoding.GetEncoding("Shift_JIS")), "<tr class=""nowtunes_tr[01]"">").Count
    End Function

    <Fact>
    Public Sub EachTrackChangePublishesImagePagesAndHistory()
        Publishing("File|Song A|Sample Artist|Sample Album|Pop|80|0|none" & vbLf &
                   "File|Song B|Blue Band|Blue Album|Rock|40|0|" & GetAppPath() & "data/blue.png" & vbLf &
                   "File|Song C|Nobody|Lost Album|Pop|0|0|none" & vbLf &
                   "File|Song D|Tiny Artist|Tiny Album|Pop|0|0|none" & vbLf)
        WriteIni("Amazon", "ArtWorkSave", "1")
        File.WriteAllText(GetAppPath() & "nowtunes.css", "td { color: black }")
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            ' artwork from the item search, the player's own, the replacement image (no match, or a found
            ' image too small), the player's again
            Dim steps As New List(Of Tuple(Of Action, String, Integer))
            ' The first step does nothing because the first track is already current after
            ' linking.
            steps.Add(Tuple.Create(Of Action, String, Integer)(Sub() Return, "Sample Album", &HFF0000))
            steps.Add(Tuple.Create(Of Action, String, Integer)(Sub() form.Button5.PerformClick(), "Blue Album", &HFF))
            steps.Add(Tuple.Create(Of Action, String, Integer)(Sub() form.Button5.PerformClick(), "Lost Album", &H808080))
            steps.Add(Tuple.Create(Of Action, String, Integer)(Sub() form.Button5.PerformClick(), "Tiny Album", &H808080))
            steps.Add(Tuple.Create(Of Action, String, Integer)(Sub() form.Button4.PerformClick(), "Lost Album", &H808080))
            steps.Add(Tuple.Create(Of Action, String, Integer)(Sub() form.Button4.PerformClick(), "Blue Album", &HFF))
            For i As Integer = 0 To steps.Count - 1
                steps(i).Item1.Invoke()
                Raise(form, "Timer1_Tick")
                Assert.Equal("Upload Success.", form.StatusLabel.Text)
                Assert.Equal(steps(i).Item3, Pixel(services.Uploaded("now.png"), 10, 10))
                ' Each step adds a history row, including the returns to Lost Album and Blue
                ' Album, because only a song identical to the previous one is skipped. Six steps
                ' therefore end with six rows.
                Assert.Equal(i + 1, Rows(services.Uploaded("list.html")))
                Dim jump As String = File.ReadAllText(services.Uploaded("now.html"))
                ' Spaces in the album become '+' in the jump URL. Both the configured tag and the
                ' placeholder are allowed.
                Assert.Matches("URL=http://www\.amazon\.co\.jp/exec/obidos/external-search/[-0-9]+\?tag=(tag-22|YOUR_ASSOCIATE_TAG)&mode=music-jp&.*keyword=" & steps(i).Item2.Replace(" ", "\+"), jump)
                ' With ArtWorkSave set, the first upload stores the found image in the track and
                ' uploads nowtunes.css. After the file is deleted here, a later check confirms
                ' that no later tick uploads it again.
                If i = 0 Then
                    ' the found image is registered to the track
                    Assert.Equal(1, New iTunesLib.iTunesApp().CurrentTrack.Artwork.Count)
                    Assert.True(File.Exists(services.Uploaded("nowtunes.css")))
                    File.Delete(services.Uploaded("nowtunes.css"))
                End If
            Next
            Assert.False(File.Exists(services.Uploaded("nowtunes.css")))
            ' the song's text is drawn in white on the base image
            Using image As New Bitmap(services.Uploaded("now.png"))
                Assert.Equal(New Size(210, 60), image.Size)
                ' At least one white pixel must fall in x 39 to 98 and y 9 to 20.
                Assert.Contains(Enumerable.Range(39, 60).SelectMany(Function(x) Enumerable.Range(9, 12).Select(Function(y) image.GetPixel(x, y).ToArgb())), Function(c) c = Color.White.ToArgb())
            End Using
            Assert.Contains("<td class=""nowtunes_song"">Song B</td>", File.ReadAllText(services.Uploaded("list.html"), Encoding.GetEncoding("Shift_JIS")))
            ' N8: the picture's menu opens the pages with the browser
            Dim log As String = Path.GetTempFileName()
            Environment.SetEnvironmentVariable("BROWSER_LOG", log)
            ' The folder under Services.Stubs goes first on PATH, so the program that BrowserStart
            ' names is looked up there, and each opened path is expected in the BROWSER_LOG file.
            Environment.SetEnvironmentVariable("PATH", Services.Stubs & "browser:" & Environment.GetEnvironmentVariable("PATH"))
            form.MenuItem1.PerformClick()
            form.MenuItem2.PerformClick()
            ' Process.Start does not wait for the started program, so the sleep gives it time to
            ' write the log.
            Threading.Thread.Sleep(500)
            ' Sorting makes the check hold whichever page the two processes log first.
            Assert.Equal(New String() {GetAppPath() & "list.html", GetAppPath() & "now.html"}, File.ReadAllLines(log).OrderBy(Function(line) line))
            form.Close()
        End Using
        Dim history As String = File.ReadAllText(ListFile, Encoding.GetEncoding("Shift_JIS"))
        ' Six ticks made six history entries, and closing the form wrote them all to the file.
        Assert.Equal(6, RegularExpressions.Regex.Matches(history, "no=").Count)
        Assert.Contains("so=Song C", history)
    End Sub

    <Fact>
    Public Sub SkipsStreamsUnknownKindsAndPodcasts()
        ' A URL track, an unknown kind and a Podcast genre must all be skipped. newsong0 stays
        ' Nothing and nothing reaches the history.
        Publishing("URL|Stream|Radio|Live|Pop|0|0|none" & vbLf & "Unknown|What|Who|Where|Pop|0|0|none" & vbLf & "File|Episode|Host|Show|Podcast|0|0|none" & vbLf, "0")
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            For i As Integer = 1 To 3
                Raise(form, "Timer1_Tick")
                Assert.Null(form.newsong0)
                form.Button5.PerformClick()
            Next
        End Using
        Assert.Equal(0, Form1.list_count)
    End Sub

    <Fact>
    Public Sub RatingBecomesOneToFiveStars()
        ' A rating becomes stars rounded up to the next multiple of 20: 20 gives one star, 21
        ' gives two (21 / 20 = 1.05 rounds up), 40 gives two, and 100 gives five.
        Dim ratings() As Integer = {0, 20, 21, 40, 60, 80, 100}
        Publishing(String.Join(vbLf, ratings.Select(Function(r) "File|Song " & r & "|Artist|Album|Pop|" & r & "|0|none")), "0")
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            For Each stars As String In New String() {"", "★", "★★", "★★", "★★★", "★★★★", "★★★★★"}
                Raise(form, "Timer1_Tick")
                Assert.Equal(stars, form.newrate0)
                ' list_count is the index of the newest entry, so the history stores the same
                ' stars.
                Assert.Equal(stars, form.list_myrate(CInt(Form1.list_count)))
                form.Button5.PerformClick()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ImageDrawsShadowsAndScalesTheArtwork()
        ' Each run writes the INI again with RateShadow off and then on, with SongShadow off in
        ' both.
        For Each shadow As String In New String() {"0", "1"}
            Publishing("File|Song|Artist|Album|Pop|100|0|" & GetAppPath() & "data/blue.png", "0")
            WriteIni("FTP", "PNGName", "")
            WriteIni("PNG", "RateShadow", shadow)
            WriteIni("PNG", "SongShadow", "0")
            Using form As Form1 = Open(New Form1)
                form.Button1.PerformClick()
                Raise(form, "Timer1_Tick")
                Dim image As Bitmap = CType(form.PictureBox1.Image, Bitmap)
                ' 100 x 50 artwork in a 32 x 32 box at (6, 6): 32 x 16
                Assert.Equal(&HFF, image.GetPixel(36, 20).ToArgb() And &HFFFFFF)
                Assert.NotEqual(&HFF, image.GetPixel(36, 24).ToArgb() And &HFFFFFF)
                ' the black shadow is darker than the base image (#303030)
                Dim black As Boolean = Enumerable.Range(18, 60).Any(Function(x) Enumerable.Range(40, 14).Any(Function(y) image.GetPixel(x, y).R < &H30))
                Assert.Equal(shadow = "1", black)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub JumpPageUsesTheStoreScriptWhenAmazonIsNotUsed()
        ' With FTPUse "0", the jump page is only written to the program's folder, which is where
        ' the test reads it.
        Publishing("File|It's|Artist|Album|Pop|0|0|none", "0")
        WriteIni("Amazon", "NotUse", "1")
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            Raise(form, "Timer1_Tick")
        End Using
        Dim jump As String = File.ReadAllText(GetAppPath() & "now.html")
        Assert.Contains("search?term='Album Artist'"";", jump)
        Assert.Contains("<BODY onload=""setTimeout('itms_jump()',0)""></BODY>", jump)
        Assert.DoesNotContain("amazon", jump)
    End Sub

    <Fact>
    Public Sub UploadWaitsTheSetTimeAndSkipsLowRatings()
        ' "Low" has a rating of 60, three stars, and NonUploadRate is 3, so its tick records
        ' nothing. "High" has four stars.
        Publishing("File|Low|Artist|Album|Pop|60|0|none" & vbLf & "File|High|Artist|Album|Pop|80|0|none" & vbLf)
        WriteIni("FTP", "NonUploadUse", "1")
        WriteIni("FTP", "NonUploadRate", "3")
        WriteIni("FTP", "UploadWaitUse", "1")
        WriteIni("FTP", "UploadWaitTime", "10")
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            Raise(form, "Timer1_Tick")
            Assert.Equal(0, Form1.list_count)
            form.Button5.PerformClick()
            ' 10 seconds of wait: two ticks of 5 seconds, then the upload
            For Each count As Integer In New Integer() {0, 0, 1}
                Raise(form, "Timer1_Tick")
                Assert.Equal(count, Form1.list_count)
            Next
            Assert.Equal("Upload Success.", form.StatusLabel.Text)
        End Using
        Assert.Contains("High", File.ReadAllText(services.Uploaded("list.html")))
    End Sub

    <Fact>
    Public Sub JumpPageIsUploadedOnlyWhenTheAlbumOrArtistChanges()
        Publishing("File|Song A|Artist|Album|Pop|0|0|none" & vbLf & "File|Song B|Artist|Album|Pop|0|0|none" & vbLf & "File|Song C|Other|Album|Pop|0|0|none" & vbLf)
        ' Active mode and a .jpg name: the first two bytes FF D8 show that the image is saved as
        ' JPEG.
        WriteIni("FTP", "ActiveMode", "1")
        WriteIni("FTP", "PNGName", "now.jpg")
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            ' Song A is first and is uploaded. Song B has the same album and artist and is not.
            ' Song C has a new artist and is uploaded.
            For Each uploaded As Boolean In New Boolean() {True, False, True}
                File.Delete(services.Uploaded("now.html"))
                Raise(form, "Timer1_Tick")
                Assert.Equal("Upload Success.", form.StatusLabel.Text)
                Assert.Equal(uploaded, File.Exists(services.Uploaded("now.html")))
                form.Button5.PerformClick()
            Next
        End Using
        Assert.Contains("Song C", File.ReadAllText(services.Uploaded("list.html")))
        Assert.Equal(New Byte() {&HFF, &HD8}, File.ReadAllBytes(services.Uploaded("now.jpg")).Take(2).ToArray())
        File.Delete(services.Uploaded("now.jpg"))
    End Sub

    <Fact>
    Public Sub UnreachableServerIsReportedAndTheNextChangeUploadsOnceItIsBack()
        Publishing("File|Song A|Artist|Album A|Pop|0|0|" & GetAppPath() & "data/blue.png" & vbLf & "File|Song B|Artist|Album B|Pop|0|0|none" & vbLf)
        WriteIni("PNG", "ArtworkReplace", "0")
        services.StopFtp()
        ' the player's artwork cannot be saved either
        File.Delete(GetAppPath() & "__aw.png")
        ' A folder at the artwork file's path makes saving the player's artwork fail during the
        ' same run as the FTP failure.
        Directory.CreateDirectory(GetAppPath() & "__aw.png")
        Try
            Using form As Form1 = Open(New Form1)
                form.Button1.PerformClick()
                Raise(form, "Timer1_Tick")
                Assert.Equal("ftp接続エラー", form.StatusLabel.Text)
                services.StartFtp()
                form.Button5.PerformClick()
                ' the retry waits four ticks
                For i As Integer = 1 To 5
                    Raise(form, "Timer1_Tick")
                Next
                Assert.Equal("Upload Success.", form.StatusLabel.Text)
            End Using
        Finally
            ' The server is restarted and the folder removed even when an assertion fails, so the
            ' next test starts clean.
            services.StartFtp()
            If Directory.Exists(GetAppPath() & "__aw.png") Then Directory.Delete(GetAppPath() & "__aw.png")
        End Try
        Assert.Contains("Song B", File.ReadAllText(services.Uploaded("list.html")))
    End Sub

    <Fact>
    Public Sub TwitPostsTheAlbumOnceAndReportsAWrongPassword()
        Publishing("File|Song A|Sample Artist|Sample Album|Pop|0|0|none" & vbLf & "File|Song B|Other Artist|Other Album|Pop|0|0|none" & vbLf, "0")
        WriteIni("Twitter", "User", "nowtunes")
        WriteIni("Twitter", "Password", EncodePassword("secret", "__NowTunes"))
        Using form As Form1 = Open(New Form1)
            form.Button1.PerformClick()
            Raise(form, "Timer1_Tick")
            Assert.Equal("Twitterへ投稿しました。", AnswerMessage(Sub() form.Button6.PerformClick(), DialogResult.OK))
            Assert.Equal("このアルバムはTwitterへ投稿済です。", AnswerMessage(Sub() form.Button6.PerformClick(), DialogResult.OK))
            WriteIni("Twitter", "Password", EncodePassword("wrong", "__NowTunes"))
            form.Button5.PerformClick()
            Raise(form, "Timer1_Tick")
            Assert.Equal("Twitterへの送信に失敗しました。", AnswerMessage(Sub() form.Button6.PerformClick(), DialogResult.OK))
            ' no way to the server
            Dim proxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
            ' DefaultWebProxy is shared by the whole process, so the Finally block restores it
            ' once the failed post has been checked.
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & Services.FreePort())
            Try
                Assert.Equal("Twitterへの送信に失敗しました。", AnswerMessage(Sub() form.Button6.PerformClick(), DialogResult.OK))
            Finally
                Net.WebRequest.DefaultWebProxy = proxy
            End Try
        End Using
        ' Only the first post reaches the server, with the text "NowTunes : album / artist".
        Assert.Equal(New String() {"nowtunes" & vbTab & "NowTunes : Sample Album / Sample Artist"}, File.ReadAllLines(Path.Combine(services.WebData, "statuses.txt")))
    End Sub

End Class
