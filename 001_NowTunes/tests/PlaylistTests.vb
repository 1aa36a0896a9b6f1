Imports System.IO
Imports System.Text

''' <summary>
''' The history (SaveSongList, NPlist.dat) and the playlist page (SaveListHtml) that N3 and N11 rest on.
''' </summary>
Public Class PlaylistTests

    <Fact>
    Public Sub HistoryAddsChangedSongsAndKeepsTheLastHundred()
        Fresh()
        Using form As Form1 = Open(New Form1)
            form.SaveSongList("Album", "Artist", "Song 0", "★", True, "Pop")
            form.SaveSongList("Album", "Artist", "Song 0", "★", True, "Pop")
            Assert.Equal(1, Form1.list_count)
            Assert.Equal("1", form.list_compilation(1))
            ' The date is stored as yyyy/MM/dd, which is also why a later check expects a length
            ' of 10.
            Assert.Matches("^\d{4}/\d\d/\d\d$", form.list_date(1))
            For i As Integer = 1 To 100
                form.SaveSongList("Album", "Artist", "Song " & i, "", False, "Pop")
            Next
            Assert.Equal(100, Form1.list_count)
            Assert.Equal("Song 1", form.list_song(1))
            Assert.Equal("Song 100", form.list_song(100))
        End Using
    End Sub

    <Theory>
    <InlineData(0L, "Shift_JIS")>
    <InlineData(1L, "UTF-8")>
    Public Sub HistoryFileRoundTripsInTheChosenEncoding(ByVal charCode As Long, ByVal encoding As String)
        Fresh()
        Using form As Form1 = Open(New Form1)
            form.list_CharCode = charCode
            form.SaveSongList("アルバム", "歌手", "曲名", "★★★", True, "Classical")
            form.SaveListData("NPlist.dat")
            Assert.Contains("so=曲名", File.ReadAllText(ListFile, System.Text.Encoding.GetEncoding(encoding)))
            ' list_count is cleared so that LoadListData must rebuild the entry from the file
            ' rather than keep it from SaveSongList.
            Form1.list_count = 0
            form.LoadListData("NPlist.dat")
            Assert.Equal(1, Form1.list_count)
            Assert.Equal(New String() {"アルバム", "歌手", "曲名", "★★★", "1", "Classical"},
                         New String() {form.list_album(1), form.list_artist(1), form.list_song(1), form.list_myrate(1), form.list_compilation(1), form.list_genre(1)})
            Assert.Equal(10, form.list_date(1).Length)
        End Using
    End Sub

    Private Shared Function Page(ByVal form As Form1, ByVal encoding As String) As String
        form.SaveListHtml("list.html")
        Return File.ReadAllText(GetAppPath() & "list.html", System.Text.Encoding.GetEncoding(encoding))
    End Function

    <Fact>
    Public Sub PlaylistPageListsNewestFirstUpToTheMaximumInTheChosenEncoding()
        Fresh()
        Using form As Form1 = Open(New Form1)
            For i As Integer = 1 To 5
                form.SaveSongList("Album " & i, "Artist & Co", "曲 " & i, "", False, "Pop")
            Next
            ' Five songs with a maximum of 3 show only the newest three, in reverse order,
            ' numbered from 1.
            form.PlayListMax = 3
            Dim sjis As String = Page(form, "Shift_JIS")
            Assert.Contains("charset=Shift_JIS", sjis)
            Assert.Contains("<th class=""nowtunes_th"">No.</th>", sjis)
            Assert.DoesNotContain("MyRate", sjis)
            Dim songs = RegularExpressions.Regex.Matches(sjis, "<td class=""nowtunes_song"">(.*?)</td>").Cast(Of RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value)
            Assert.Equal(New String() {"曲 5", "曲 4", "曲 3"}, songs.ToArray())
            Assert.Contains("<td class=""nowtunes_no"">1</td>", sjis)
            ' The Replace lets the check pass whether the page carries AmazonText itself or the
            ' YOUR_ASSOCIATE_TAG placeholder.
            Assert.Contains("tag=" & form.AmazonText & "&mode=music-jp", sjis.Replace("YOUR_ASSOCIATE_TAG", form.AmazonText))
            ' The '&' in "Artist & Co" cannot stay in a query, so it becomes a space. The
            ' Shift_JIS page keeps spaces as they are, while the UTF-8 page encodes each space as
            ' '+'.
            Assert.Contains("&encoding-string-jp=日本語&keyword=Artist   Co", sjis)

            form.list_CharCode = 1
            Dim utf8 As String = Page(form, "UTF-8")
            Assert.Contains("charset=UTF-8", utf8)
            Assert.Contains("&keyword=Artist+++Co", utf8)
        End Using
    End Sub

    <Fact>
    Public Sub PlaylistPageJumpsToTheStoreScriptWhenAmazonIsNotUsed()
        Fresh()
        Using form As Form1 = Open(New Form1)
            form.SaveSongList("Album", "Artist", "It's", "", False, "Pop")
            form.AmazonNotUse = True
            Dim html As String = Page(form, "Shift_JIS")
            Assert.Contains("function jump(a,b,c)", html)
            Assert.Contains("<a href=""javaScript:jump('Artist%20It%252527s','Artist%20It%2527s','Artist%20It\u0027s')"">It&#39;s</a>", html)
        End Using
    End Sub

End Class
