Imports System.Threading
Imports iTunesLib
Imports System.Web
Imports System.Drawing.Drawing2D
Imports MELVALOR.Net
Imports System.Runtime.InteropServices

''' <summary>
''' Main window of the program. While linked, it polls the iTunes COM object on Timer1 every five
''' seconds and draws the current track onto a base image. It keeps a rolling list of up to 100
''' played tracks, writes an HTML page for the current album and an HTML playlist, and can upload
''' those files by FTP. Settings live in NowTunes.ini under GetAppPath and are read in OnLoad, again
''' after the settings dialog, and partly on every draw.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created by the first upload in Timer1_Tick and reused on later ticks. Every error handler
    ''' and every unlink sets it to Nothing, so the next upload builds a fresh connection.
    ''' </summary>
    Dim FtpClient As MELVALOR.Net.FtpClient
    ''' <summary>
    ''' Local port range 10000 to 12000, handed to the FTP client only in active mode.
    ''' </summary>
    Dim FtpLpe As MELVALOR.Net.PortEntry = New MELVALOR.Net.PortEntry(10000, 12000)
    ''' <summary>
    ''' Remote directory built from PathText on each upload; its FullName is the prefix for every
    ''' uploaded file name.
    ''' </summary>
    Dim CurrentDirectory As MELVALOR.IO.DirectoryInfo
    ''' <summary>
    ''' Column captions for the HTML playlist, indexed by the item numbers 0 to 6 that SaveListHtml
    ''' reads from the ItemNN keys and WriteLineByType switches on.
    ''' </summary>
    Public playitemlist() As String = New String() {"No.", "Song", "Artist", "Album", "MyRate", "Date", "Time"}
    Public iTunesApp As iTunesLib.iTunesApp
    ''' <summary>
    ''' True between starting and stopping the link with Button1 or MenuItem8; it decides whether
    ''' those handlers start or stop.
    ''' </summary>
    Public iTunesLink As Boolean
    Public ServerText As String
    Public UserText As String
    Public PassText As String
    Public PathText As String
    Public HtmlNameText As String
    Public PngNameText As String
    Public PlaylistNameText As String
    ''' <summary>
    ''' Number of newest list entries written to the HTML playlist, clamped to 1..100 when read.
    ''' </summary>
    Public PlayListMax As Long
    Public AmazonText As String
    ''' <summary>
    ''' When True, links use itms search URLs for the iTunes Store instead of Amazon search URLs.
    ''' </summary>
    Public AmazonNotUse As Boolean
    ''' <summary>
    ''' nowalbum, nowsinger and nowsong hold the last fully processed track, with each "&amp;"
    ''' already turned into a space. Timer1_Tick compares against them to detect a change, so
    ''' clearing them forces the current track to be treated as new.
    ''' </summary>
    Public nowalbum As String
    Public nowsinger As String
    Public nowsong As String
    ''' <summary>
    ''' Album and artist of the last successful post by Button6, used to refuse a second post of the
    ''' same album.
    ''' </summary>
    Public twitalbum As String
    Public twitsinger As String
    ''' <summary>
    ''' The track currently held back by the upload delay; when it changes, upwaitcounter restarts
    ''' from zero.
    ''' </summary>
    Public waitalbum As String
    Public waitsinger As String
    Public waitsong As String
    ''' <summary>
    ''' Raw album, artist and title read on the latest tick, plus the star string built from the
    ''' rating.
    ''' </summary>
    Public newalbum0 As String
    Public newsinger0 As String
    Public newsong0 As String
    Public newrate0 As String
    ''' <summary>
    ''' Set at the start of a Timer1_Tick pass and cleared on every exit path. A tick that finds it
    ''' set returns at once, and the context menu handlers also refuse to act while it is set.
    ''' </summary>
    Public reentryflg As Boolean
    ''' <summary>
    ''' Threshold in stars, 0..5. Combined with NonUploadUse, tracks rated at or below
    ''' NonUploadRateVal times 20 are only drawn, not saved or uploaded.
    ''' </summary>
    Public NonUploadRateVal As Long
    ''' <summary>
    ''' -1 when the NonUploadUse setting is "1", otherwise 0; Timer1_Tick tests for -1.
    ''' </summary>
    Public NonUploadUse As Long
    Public FTPUploadUse As Boolean
    Public FTPActiveMode As Boolean
    ''' <summary>
    ''' The list_ arrays are parallel, with 101 slots each. Entries live in indexes 1..list_count,
    ''' oldest first; slot 0 is outside the used range.
    ''' </summary>
    Public list_album(100) As String
    Public list_song(100) As String
    Public list_artist(100) As String
    Public list_date(100) As String
    Public list_time(100) As String
    Public list_myrate(100) As String
    Public list_compilation(100) As String
    Public list_genre(100) As String
    ''' <summary>
    ''' Shared, so every Form1 instance sees the same count even though the arrays belong to each
    ''' instance.
    ''' </summary>
    Public Shared list_count As Long
    ''' <summary>
    ''' Seconds of delay already spent on the current track, stepped by 5 per tick until it reaches
    ''' UploadWaitTime.
    ''' </summary>
    Public upwaitcounter As Long
    Public UploadWaitUse As Boolean
    Public UploadWaitTime As Long
    ''' <summary>
    ''' True while the picture shows no fully processed track: the blank image after an unlink, or a
    ''' preview during the upload delay. PictureBox1_MouseUp and the menu items ignore clicks then.
    ''' </summary>
    Public TemporaryDisp As Boolean
    ''' <summary>
    ''' Set once the stylesheet upload has been attempted, so nowtunes.css is sent at most once per
    ''' run.
    ''' </summary>
    Public firstupflg As Boolean
    Public ArtworkReplace As Boolean
    Public ArtworkReplaceFName As String
    Public ArtWorkGet As Boolean
    Public ArtWorkSave As Boolean
    ''' <summary>
    ''' Number of five-second ticks to skip after an FTP failure; Timer1_Tick counts it down.
    ''' </summary>
    Public WaitCount As Long
    ''' <summary>
    ''' 0 selects Shift_JIS and 1 selects UTF-8 for the saved list data and the HTML playlist.
    ''' </summary>
    Public list_CharCode As Long

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    ''' <summary>
    ''' ANSI profile-file reader used by GetINIValue. It copies the key's value, or the default when
    ''' the key is missing, into the caller's buffer.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
            (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, _
             <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpReturnedString As System.Text.StringBuilder, _
             ByVal nSize As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As UInt32

    ''' <summary>
    ''' ANSI profile-file writer used by SetINIValue; a nonzero result means the write succeeded.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
                (ByVal lpApplicationName As String, _
                 ByVal lpKeyName As String, ByVal lpString As String, _
                 ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Toggles the iTunes link. Starting creates the COM object, begins playback and turns on
    ''' polling. Stopping drops the FTP client and the COM object, clears the remembered track so a
    ''' later start treats it as new, and redraws the empty base image. MenuItem8_Click does the
    ''' same work.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error GoTo ButtonErr
        If iTunesLink = False Then
            iTunesApp = New iTunesLib.iTunesApp
            iTunesApp.Play()
            ' Timer1 alone drives the track check, the file writes and the uploads. Its
            ' five-second tick is also the unit that WaitCount and upwaitcounter count in.
            Timer1.Interval = 5000
            Timer1.Enabled = Not Timer1.Enabled
            Button1.Text = "iTunes連携停止"
            MenuItem8.Text = "連携停止"
            MenuItem5.Text = "再生／停止"
            iTunesLink = True
            Exit Sub
        End If
        ' Clearing WaitCount here means a new link starts without a pause left over from an
        ' earlier FTP failure.
        WaitCount = 0
        If FtpClient IsNot Nothing Then
            FtpClient = Nothing
        End If
        nowalbum = ""
        nowsinger = ""
        nowsong = ""
        waitalbum = ""
        waitsinger = ""
        waitsong = ""
        Timer1.Enabled = False
        iTunesApp = Nothing
        Button1.Text = "iTunes連携開始"
        MenuItem8.Text = "連携開始"
        StatusLabel.Text = ""
        DrawPngPicture("", "", "", "", False, 0)
        TemporaryDisp = True
        iTunesLink = False
        Exit Sub
' If creating or controlling iTunes fails, the form falls back to the unlinked state, so the
' button text matches the real state.
ButtonErr:
        Timer1.Enabled = False
        iTunesApp = Nothing
        Button1.Text = "iTunes連携開始"
        MenuItem8.Text = "連携開始"
        StatusLabel.Text = ""
        DrawPngPicture("", "", "", "", False, 0)
        TemporaryDisp = True
        iTunesLink = False
    End Sub

    ''' <summary>
    ''' Core polling step. It reads the current iTunes track and skips streams, unknown kinds and
    ''' podcasts. It derives a star rating and a change level, then resolves artwork: embedded
    ''' first, else an Amazon image, else a replacement file. Finally it either only previews, or
    ''' draws, records the track, writes the album and playlist pages and uploads them with the
    ''' image. Errors jump to one of three labels that reset state so the next tick retries.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim objStreamWriter1 As IO.StreamWriter
        Dim fromStream As System.IO.Stream
        On Error GoTo TickErr
        ' Pause after an FTP failure, which sets WaitCount to 4. If UploadWaitTime is 0, the tests
        ' give 20, 15, 10 and 5, all above zero, so four ticks (20 s) are skipped. If
        ' UploadWaitTime is 10, the tests give 10 and 5, so two ticks are skipped and the third
        ' proceeds.
        If WaitCount * 5 - UploadWaitTime > 0 Then
            WaitCount = WaitCount - 1
            Exit Sub
        End If
        WaitCount = 0
        ' Stops a pass from starting while another is still in progress; every exit below clears
        ' the flag again.
        If reentryflg Then
            Exit Sub
        End If
        reentryflg = True
        If iTunesApp Is Nothing Then
            reentryflg = False
            Exit Sub
        End If
        Dim iITrack As iTunesLib.IITTrack
        ' CurrentTrack is Nothing when iTunes has no current track; nothing is drawn or uploaded
        ' then.
        iITrack = iTunesApp.CurrentTrack
        If iITrack Is Nothing Then
            reentryflg = False
            Exit Sub
        End If
        ' URL and unknown track kinds are ignored, so the picture keeps showing the previous
        ' track.
        If iITrack.Kind = ITTrackKind.ITTrackKindURL Or _
            iITrack.Kind = ITTrackKind.ITTrackKindUnknown Then
            reentryflg = False
            Exit Sub
        End If
        ' For file, device and shared-library tracks, the genre "Podcast" also stops the pass.
        If iITrack.Kind = ITTrackKind.ITTrackKindFile Or _
            iITrack.Kind = ITTrackKind.ITTrackKindDevice Or _
            iITrack.Kind = ITTrackKind.ITTrackKindSharedLibrary Then
            If iITrack.Genre = "Podcast" Then
                reentryflg = False
                Exit Sub
            End If
        End If
        ' The raw values are used for drawing and for the saved list. The copies with "&" replaced
        ' by spaces are used for change detection and for search keywords.
        newalbum0 = iITrack.Album
        newsinger0 = iITrack.Artist
        newsong0 = iITrack.Name
        Dim compilation As Boolean = iITrack.Compilation
        Dim genre As String = iITrack.Genre
        ' While the window is hidden in the tray, the tooltip shows "song - artist" cut to 63
        ' characters, the most NotifyIcon.Text accepts.
        If Not Me.Visible Then
            NotifyIcon1.Text = Strings.Left(newsong0 & " - " & newsinger0, 63)
        End If
        Dim nalbum0, nsinger0, nsong0 As String
        nalbum0 = Replace(newalbum0, "&", " ")
        nsinger0 = Replace(newsinger0, "&", " ")
        nsong0 = Replace(newsong0, "&", " ")
        Dim ratelong As Long
        ' Rating runs from 0 to 100, and each 20 points is one star. For example, 60 gives "★★★",
        ' 61 to 80 gives "★★★★", and 0 gives no stars.
        ratelong = iITrack.Rating
        If ratelong = 0 Then
            newrate0 = ""
        ElseIf ratelong <= 20 Then
            newrate0 = "★"
        ElseIf ratelong <= 40 Then
            newrate0 = "★★"
        ElseIf ratelong <= 60 Then
            newrate0 = "★★★"
        ElseIf ratelong <= 80 Then
            newrate0 = "★★★★"
        Else
            newrate0 = "★★★★★"
        End If
        ' Change level: 0 means the same track as last processed, 1 means only the title changed,
        ' 2 means the album or artist changed. The next song on the same album gives 1; a new
        ' album gives 1 + 1 = 2. With an empty album, only an artist change against a non-empty
        ' previous artist raises the level to 2.
        Dim ChangeFlg As Long
        If nowalbum <> nalbum0 Or nowsinger <> nsinger0 Or nowsong <> nsong0 Then
            ChangeFlg = 1
        Else
            ChangeFlg = 0
        End If
        If nalbum0 <> "" Then
            If nowalbum <> nalbum0 Or nowsinger <> nsinger0 Then
                ChangeFlg = ChangeFlg + 1
            End If
        ElseIf nowsinger <> "" Then
            If nowsinger <> nsinger0 Then
                ChangeFlg = ChangeFlg + 1
            End If
        End If
        ' Nothing new. Resetting upwaitcounter here restarts the upload delay if the same track is
        ' later seen as changed.
        If ChangeFlg = 0 Then
            upwaitcounter = 0
            reentryflg = False
            Exit Sub
        End If
        ' Artwork resolution sets artflg (an image file is ready) and artfmt (0 bmp, 1 jpg, 2
        ' png). DrawPngPicture uses these to pick __aw.bmp, __aw.jpg or __aw.png.
        Dim iITArtworkCollection As iTunesLib.IITArtworkCollection
        iITArtworkCollection = iITrack.Artwork
        Dim artflg As Boolean
        Dim artfmt As Long
        If iITArtworkCollection.Count = 0 Then
            artflg = False
            ' An Amazon lookup happens only when the track has no embedded artwork, ArtWorkGet is
            ' on and the album name is known, because the search keyword is built from the album.
            If ArtWorkGet And nalbum0 <> "" Then
                ' Deleting the previous response first keeps a result left by an earlier track
                ' from being parsed.
                If IO.File.Exists(GetAppPath() & "__amzimg.xml") Then
                    IO.File.Delete(GetAppPath() & "__amzimg.xml")
                End If
                Dim amzURL As String
                Dim amzwebClient As New Net.WebClient
                ' Classical tracks search the classical index and everything else the music index;
                ' the keyword is quoted and URL-encoded.
                If genre = "Classical" Then
                    amzURL = "http://webservices.amazon.co.jp/onca/xml?Service=AWSECommerceService&SubscriptionId=YOUR_SUBSCRIPTION_ID&AssociateTag=YOUR_ASSOCIATE_TAG&Operation=ItemSearch&IdType=ASIN&ContentType=text/html&Page=1&ResponseGroup=ItemAttributes,Images&Version=2004-10-04&Style=xml&SearchIndex=Classical&Keywords="""
                Else
                    amzURL = "http://webservices.amazon.co.jp/onca/xml?Service=AWSECommerceService&SubscriptionId=YOUR_SUBSCRIPTION_ID&AssociateTag=YOUR_ASSOCIATE_TAG&Operation=ItemSearch&IdType=ASIN&ContentType=text/html&Page=1&ResponseGroup=ItemAttributes,Images&Version=2004-10-04&Style=xml&SearchIndex=Music&Keywords="""
                End If
                ' For compilations, or when the artist is empty, only the album name is searched;
                ' otherwise album and artist together.
                If compilation = False And nsinger0 <> "" Then
                    amzURL = amzURL & System.Web.HttpUtility.UrlEncode(nalbum0 & " " & nsinger0) & """"
                Else
                    amzURL = amzURL & System.Web.HttpUtility.UrlEncode(nalbum0) & """"
                End If
                ' A failed download raises an error that jumps to TickErr and abandons the whole
                ' pass. The cleared now fields make the next tick try again.
                amzwebClient.DownloadFile(amzURL, GetAppPath() & "__amzimg.xml")
                If IO.File.Exists(GetAppPath() & "__amzimg.xml") Then
                    Dim amzstreamReader As New IO.StreamReader(GetAppPath() & "__amzimg.xml")
                    Dim amzbuffer As String
                    amzbuffer = amzstreamReader.ReadToEnd()
                    amzstreamReader.Close()
                    Dim artistmatch As Boolean = False
                    Dim amzSinger As String
                    Dim amzStart, amzEnd As Integer
                    ' Extracts the first artist credit. The substring starts 23 characters past
                    ' the match, the length of the opening tag itself, and runs up to "</Creator".
                    ' Each "&amp;" is turned back into "&".
                    amzStart = amzbuffer.IndexOf("<Creator Role=""アーティスト"">")
                    If amzStart > 0 Then
                        amzEnd = amzbuffer.IndexOf("</Creator", amzStart)
                        If amzEnd > 0 Then
                            amzSinger = amzbuffer.Substring(amzStart + 23, amzEnd - (amzStart + 23))
                            amzSinger = amzSinger.Replace("&amp;", "&")
                            ' artistmatch becomes True when the first character of the iTunes
                            ' artist differs from that of the Amazon artist. In that case no
                            ' Amazon image is downloaded, and the replacement step below decides
                            ' the artwork.
                            If Strings.Left(nsinger0, 1) <> Strings.Left(amzSinger, 1) Then
                                artistmatch = True
                            End If
                        End If
                    End If
                    ' Only the first image tag present is tried, largest first. The offsets 17, 18
                    ' and 17 are the lengths of "<LargeImage><URL>", "<MediumImage><URL>" and
                    ' "<SmallImage><URL>", so the substring is just the URL up to "</URL>".
                    If Not artistmatch Then
                        Dim amzStr, amzEnd2 As Integer
                        amzStr = amzbuffer.IndexOf("<LargeImage><URL>")
                        If amzStr > 0 Then
                            amzEnd2 = amzbuffer.IndexOf("</URL>", amzStr)
                            If amzEnd2 > 0 Then
                                amzURL = amzbuffer.Substring(amzStr + 17, amzEnd2 - (amzStr + 17))
                                amzwebClient.DownloadFile(amzURL, GetAppPath() & "__aw.jpg")
                                Dim bmp As New System.Drawing.Bitmap(GetAppPath() & "__aw.jpg")
                                Dim imgwidth As Integer = bmp.Width
                                Dim imgheight As Integer = bmp.Height
                                bmp.Dispose()
                                ' An image no larger than 60 by 40 is treated as no usable
                                ' artwork. When ArtworkReplace is on, the file named by
                                ' ReplaceFName is copied to __aw.png instead.
                                If imgwidth <= 60 And imgheight <= 40 Then
                                    artflg = False
                                    If ArtworkReplace Then
                                        If IO.File.Exists(ArtworkReplaceFName) Then
                                            IO.File.Delete(GetAppPath() & "__aw.png")
                                            IO.File.Copy(ArtworkReplaceFName, GetAppPath() & "__aw.png")
                                            artfmt = 2
                                            artflg = True
                                        Else
                                            artflg = False
                                        End If
                                    Else
                                        artflg = False
                                    End If
                                Else
                                    artfmt = 1
                                    artflg = True
                                    ' With ArtWorkSave on, the downloaded image is also added to
                                    ' the iTunes track's artwork collection, so a later pass takes
                                    ' the embedded-artwork branch.
                                    If ArtWorkSave = True And artistmatch = False Then
                                        iITrack.AddArtworkFromFile(GetAppPath() & "__aw.jpg")
                                    End If
                                End If
                            End If
                        Else
                            ' Medium image, tried only when no large-image tag exists; the same
                            ' size rule and save rule apply.
                            amzStr = amzbuffer.IndexOf("<MediumImage><URL>")
                            If amzStr > 0 Then
                                amzEnd2 = amzbuffer.IndexOf("</URL>", amzStr)
                                If amzEnd2 > 0 Then
                                    amzURL = amzbuffer.Substring(amzStr + 18, amzEnd2 - (amzStr + 18))
                                    amzwebClient.DownloadFile(amzURL, GetAppPath() & "__aw.jpg")
                                    Dim bmp As New System.Drawing.Bitmap(GetAppPath() & "__aw.jpg")
                                    Dim imgwidth As Integer = bmp.Width
                                    Dim imgheight As Integer = bmp.Height
                                    bmp.Dispose()
                                    If imgwidth <= 60 And imgheight <= 40 Then
                                        artflg = False
                                        If ArtworkReplace Then
                                            If IO.File.Exists(ArtworkReplaceFName) Then
                                                IO.File.Delete(GetAppPath() & "__aw.png")
                                                IO.File.Copy(ArtworkReplaceFName, GetAppPath() & "__aw.png")
                                                artfmt = 2
                                                artflg = True
                                            Else
                                                artflg = False
                                            End If
                                        Else
                                            artflg = False
                                        End If
                                    Else
                                        artfmt = 1
                                        artflg = True
                                        If ArtWorkSave = True And artistmatch = False Then
                                            iITrack.AddArtworkFromFile(GetAppPath() & "__aw.jpg")
                                        End If
                                    End If
                                End If
                            Else
                                ' Small image, tried only when neither larger tag exists.
                                amzStr = amzbuffer.IndexOf("<SmallImage><URL>")
                                If amzStr > 0 Then
                                    amzEnd2 = amzbuffer.IndexOf("</URL>", amzStr)
                                    If amzEnd2 > 0 Then
                                        amzURL = amzbuffer.Substring(amzStr + 17, amzEnd2 - (amzStr + 17))
                                        amzwebClient.DownloadFile(amzURL, GetAppPath() & "__aw.jpg")
                                        Dim bmp As New System.Drawing.Bitmap(GetAppPath() & "__aw.jpg")
                                        Dim imgwidth As Integer = bmp.Width
                                        Dim imgheight As Integer = bmp.Height
                                        bmp.Dispose()
                                        If imgwidth <= 60 And imgheight <= 40 Then
                                            artflg = False
                                            If ArtworkReplace Then
                                                If IO.File.Exists(ArtworkReplaceFName) Then
                                                    IO.File.Delete(GetAppPath() & "__aw.png")
                                                    IO.File.Copy(ArtworkReplaceFName, GetAppPath() & "__aw.png")
                                                    artfmt = 2
                                                    artflg = True
                                                Else
                                                    artflg = False
                                                End If
                                            Else
                                                artflg = False
                                            End If
                                        Else
                                            artfmt = 1
                                            artflg = True
                                            If ArtWorkSave = True And artistmatch = False Then
                                                iITrack.AddArtworkFromFile(GetAppPath() & "__aw.jpg")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Final fallback for this branch. Any path that left artflg False (no tag, a
                ' differing artist, too small an image) ends with the replacement image when
                ' ArtworkReplace is on and its file exists.
                If artflg = False Then
                    If ArtworkReplace Then
                        If IO.File.Exists(ArtworkReplaceFName) Then
                            IO.File.Delete(GetAppPath() & "__aw.png")
                            IO.File.Copy(ArtworkReplaceFName, GetAppPath() & "__aw.png")
                            artfmt = 2
                            artflg = True
                        Else
                            artflg = False
                        End If
                    Else
                        artflg = False
                    End If
                End If
            End If
        Else
            ' Errors while exporting embedded artwork go to PicErr instead of TickErr, so a bad
            ' image only loses the artwork, not the whole pass.
            On Error GoTo PicErr
            artflg = True
            Dim iITArtwork As iTunesLib.IITArtwork
            ' Only the first artwork item is used; the collection is 1-based.
            iITArtwork = iITArtworkCollection.Item(1)
            ' The format decides the file extension. An unrecognised format leaves artflg False,
            ' so no file is looked for later.
            Select Case iITArtwork.Format
                Case iTunesLib.ITArtworkFormat.ITArtworkFormatBMP
                    Dim picdir As New System.IO.FileInfo(GetAppPath() & "__aw.bmp")
                    Dim picname As String = picdir.FullName
                    iITArtwork.SaveArtworkToFile(picname)
                    artfmt = 0
                Case iTunesLib.ITArtworkFormat.ITArtworkFormatJPEG
                    Dim picdir As New System.IO.FileInfo(GetAppPath() & "__aw.jpg")
                    Dim picname As String = picdir.FullName
                    iITArtwork.SaveArtworkToFile(picname)
                    artfmt = 1
                Case iTunesLib.ITArtworkFormat.ITArtworkFormatPNG
                    Dim picdir As New System.IO.FileInfo(GetAppPath() & "__aw.png")
                    Dim picname As String = picdir.FullName
                    iITArtwork.SaveArtworkToFile(picname)
                    artfmt = 2
                Case Else
                    artflg = False
            End Select
            GoTo Finished
' Fallback when embedded artwork could not be saved: use the replacement image if it is configured
' and present.
PicErr:
            If ArtworkReplace Then
                If IO.File.Exists(ArtworkReplaceFName) Then
                    IO.File.Delete(GetAppPath() & "__aw.png")
                    IO.File.Copy(ArtworkReplaceFName, GetAppPath() & "__aw.png")
                    artfmt = 2
                    artflg = True
                Else
                    artflg = False
                End If
            Else
                artflg = False
            End If
            ' Resume ends error handling before control continues at Finished; a plain GoTo would
            ' leave the handler active, and a later error would not be trapped.
            Resume Finished
        End If
' From here on, errors go to TickErr again.
Finished:
        On Error GoTo TickErr
        ' Example with NonUploadRateVal 3: any rating up to 60, including unrated 0, is only
        ' drawn. The now fields are not updated on this path, so the same track is redrawn on
        ' every tick while it plays.
        If NonUploadUse = -1 Then
            If CLng(ratelong) <= NonUploadRateVal * 20 Then
                reentryflg = False
                StatusLabel.Text = ""
                DrawPngPicture(newsong0, newsinger0, newalbum0, newrate0, artflg, artfmt)
                Exit Sub
            End If
        End If
        ' Restarts the upload delay whenever the track differs from the one the delay was counting
        ' for.
        If waitsong <> nsong0 Or waitalbum <> nalbum0 Or waitsinger <> nsinger0 Then '前回と違うアルバムならカウンタをリセット
            upwaitcounter = 0
            waitsong = nsong0
            waitalbum = nalbum0
            waitsinger = nsinger0
        End If
        ' Upload delay. With UploadWaitTime 15, the ticks with the counter at 0, 5 and 10 only
        ' preview, and the picture is drawn only on the first of them. The tick that finds 15
        ' falls through to full processing. Tracks skipped faster than the delay are therefore
        ' never uploaded.
        If UploadWaitUse = True And upwaitcounter < UploadWaitTime And ChangeFlg <> 0 Then
            StatusLabel.Text = ""
            If upwaitcounter = 0 Then
                DrawPngPicture(newsong0, newsinger0, newalbum0, newrate0, artflg, artfmt)
            End If
            upwaitcounter = upwaitcounter + 5
            TemporaryDisp = True
            reentryflg = False
            Exit Sub
        End If
        ' Full processing: draw, append to the list, then build the album page.
        upwaitcounter = 0
        StatusLabel.Text = "PNG Creating..."
        DrawPngPicture(newsong0, newsinger0, newalbum0, newrate0, artflg, artfmt)
        StatusLabel.Text = "Data Saving..."
        SaveSongList(newalbum0, newsinger0, newsong0, newrate0, compilation, genre)
        ' Search keyword for the album page: album plus artist, else title plus artist, else the
        ' artist alone with a leading space. Compilations leave the artist out. Both sides of each
        ' AmazonNotUse test build the same string.
        Dim searchstr As String = ""
        If nalbum0 <> "" Then
            If AmazonNotUse Then
                searchstr = searchstr & nalbum0
            Else
                searchstr = searchstr & nalbum0
            End If
            If compilation = False And nsinger0 <> "" Then
                If AmazonNotUse Then
                    searchstr = searchstr & " " & nsinger0
                Else
                    searchstr = searchstr & " " & nsinger0
                End If
            End If
        ElseIf iITrack.Name <> "" Then
            If AmazonNotUse Then
                searchstr = searchstr & iITrack.Name
            Else
                searchstr = searchstr & iITrack.Name
            End If
            If compilation = False And nsinger0 <> "" Then
                If AmazonNotUse Then
                    searchstr = searchstr & " " & nsinger0
                Else
                    searchstr = searchstr & " " & nsinger0
                End If
            End If
        ElseIf compilation = False And nsinger0 <> "" Then
            If AmazonNotUse Then
                searchstr = searchstr & " " & nsinger0
            Else
                searchstr = searchstr & " " & nsinger0
            End If
        End If
        ' The album page is assembled from three parts. nowtunestext holds the head and, in iTunes
        ' Store mode, a redirect script. amzurltext holds the Amazon URL for a meta refresh.
        ' ltraildouble holds the closing tags.
        Dim nowtunestext As String
        nowtunestext = "<html><head>" & vbCrLf
        nowtunestext = nowtunestext & "<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">" & vbCrLf
        ' itms_jump picks a URL form by browser. It uses JsEscape text by default, and a
        ' URL-encoded form with "%" re-encoded as "%25" and "+" as "%20" when document.all exists.
        ' Opera gets the JsEscape form again. It then leaves the page and goes back in history
        ' after 2 seconds.
        If AmazonNotUse Then
            nowtunestext = nowtunestext & "<script language=""JavaScript""><!--" & vbCrLf
            nowtunestext = nowtunestext & "function itms_jump()" & vbCrLf
            nowtunestext = nowtunestext & "{" & vbCrLf
            nowtunestext = nowtunestext & "jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term='" & JsEscape(searchstr) & "'"";" & vbCrLf
            ' Example: "A&B" encodes to "A%26B", and "%" then becomes "%25", giving "A%2526B"; "a
            ' b" becomes "a+b" and then "a%20b". The "+" replacement runs after the "%" one, so
            ' the added "%20" is not escaped again.
            nowtunestext = nowtunestext & "if (document.all) jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term='" & Replace(Replace(HttpUtility.UrlEncode(searchstr), "%", "%25"), "+", "%20") & "'"";" & vbCrLf
            nowtunestext = nowtunestext & "if (navigator.userAgent.indexOf(""Opera"")!=-1) jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term='" & JsEscape(searchstr) & "'"";" & vbCrLf
            nowtunestext = nowtunestext & "window.location.replace(jpURL);" & vbCrLf
            nowtunestext = nowtunestext & "setTimeout('Auto_back()',2000)" & vbCrLf
            nowtunestext = nowtunestext & "}" & vbCrLf
            nowtunestext = nowtunestext & "function Auto_back()" & vbCrLf
            nowtunestext = nowtunestext & "{" & vbCrLf
            nowtunestext = nowtunestext & "history.back()" & vbCrLf
            nowtunestext = nowtunestext & "}" & vbCrLf
            nowtunestext = nowtunestext & "// --></script>" & vbCrLf
        End If
        ' Next(1, 10) yields 1..9. A 1 selects the tag written into the URL literal rather than
        ' AmazonText, so about one page build in nine uses it.
        Dim randsec As Object
        randsec = New System.Random
        Dim randomno As Integer
        randomno = randsec.Next(1, 10)
        Dim amzurltext As String
        ' Amazon mode only: the head ends with an immediate meta refresh, whose URL is completed
        ' by amzurltext and whose closing quote comes from ltraildouble.
        If Not AmazonNotUse Then
            nowtunestext = nowtunestext & "<meta http-equiv=""Refresh"" content=""0;URL="
            If AmazonText = "" Then
                amzurltext = "http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_TAG&mode="
                If genre = "Classical" Then
                    amzurltext = amzurltext & "classical-jp"
                Else
                    amzurltext = amzurltext & "music-jp"
                End If
                amzurltext = amzurltext & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword="
            Else
                If randomno < 2 Then
                    amzurltext = "http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_TAG&mode="
                    If genre = "Classical" Then
                        amzurltext = amzurltext & "classical-jp"
                    Else
                        amzurltext = amzurltext & "music-jp"
                    End If
                    amzurltext = amzurltext & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword="
                Else
                    amzurltext = "http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=" & AmazonText & "&mode="
                    If genre = "Classical" Then
                        amzurltext = amzurltext & "classical-jp"
                    Else
                        amzurltext = amzurltext & "music-jp"
                    End If
                    amzurltext = amzurltext & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword="
                End If
            End If
        End If
        ' The keyword is appended last, URL-encoded.
        If Not AmazonNotUse Then
            amzurltext = amzurltext & HttpUtility.UrlEncode(searchstr)
        End If
        ' Commits the track as processed; from now on the same track yields change level 0 and the
        ' pass ends early.
        If nowalbum <> nalbum0 Or nowsinger <> nsinger0 Or nowsong <> nsong0 Then
            StatusLabel.Text = ""
            nowalbum = nalbum0
            nowsinger = nsinger0
            nowsong = nsong0
        End If
        ' Also reached once the upload delay expires, since ChangeFlg keeps its value while
        ' waiting.
        If ChangeFlg > 0 Then 'アルバム単位かsong単位
            Dim ltraildouble As String
            StatusLabel.Text = "File Creating."
            ' In Amazon mode, the trailer starts with the quote and angle bracket that close the
            ' meta refresh opened in nowtunestext. The iTunes Store variant has no such tag to
            ' close and instead gets a body whose onload runs itms_jump.
            If Not AmazonNotUse Then
                ltraildouble = """><meta http-equiv=""Pragma"" content=""no-cache"">" & _
                               "<meta http-equiv=""Cache-Control"" content=""no-cache"">" & _
                               "<meta http-equiv=""Expires"" content=""Thu, 01 Dec 1994 16:00:00 GMT"">" & _
                               "</head>"
            Else
                ltraildouble = "<meta http-equiv=""Pragma"" content=""no-cache"">" & _
                               "<meta http-equiv=""Cache-Control"" content=""no-cache"">" & _
                               "<meta http-equiv=""Expires"" content=""Thu, 01 Dec 1994 16:00:00 GMT"">" & _
                               "</head>"
            End If
            If AmazonNotUse Then
                ltraildouble = ltraildouble & "<BODY onload=""setTimeout('itms_jump()',0)""></BODY>"
            End If
            ltraildouble = ltraildouble & "</html>"
            Dim nowtuneshtml As String
            ' In Amazon mode the result is the head text ending in content="0;URL= , then the
            ' search URL, then "> and the no-cache tags.
            nowtuneshtml = nowtunestext & amzurltext & ltraildouble
            ' The album page is written locally even when FTP upload is off; an empty HtmlName
            ' skips it.
            If HtmlNameText <> "" Then
                objStreamWriter1 = New IO.StreamWriter(GetAppPath() & HtmlNameText, False, System.Text.Encoding.GetEncoding("UTF-8"))
                objStreamWriter1.WriteLine(nowtuneshtml)
                objStreamWriter1.Close()
                objStreamWriter1 = Nothing
            End If
            StatusLabel.Text = ""
            If FTPUploadUse = True Then
                StatusLabel.Text = "Uploading.."
            End If
            If FTPUploadUse = True Then
                ' Connection setup: resolve the server name to its first address and connect on
                ' port 21, passive unless ActiveMode is set. If Connect returns False, the client
                ' is dropped and the FTP error path is taken.
                If FtpClient Is Nothing Then
                    On Error GoTo FtpConnectErr
                    Dim ftpLogon As MELVALOR.Net.BasicFtpLogon = New MELVALOR.Net.BasicFtpLogon(UserText, PassText)
                    Dim ipAddress As System.Net.IPAddress = System.Net.Dns.Resolve(ServerText).AddressList(0)
                    If FTPActiveMode = False Then
                        FtpClient = New MELVALOR.Net.FtpClient(ftpLogon, ipAddress, 21)
                        FtpClient.ConnectionMode = ConnectionModes.Passive
                    Else
                        ' Active mode gets 500 retries to open a local port from FtpLpe's range.
                        FtpLpe.OpenRetryCount = 500
                        FtpClient = New MELVALOR.Net.FtpClient(ftpLogon, ipAddress, 21, FtpLpe)
                        FtpClient.ConnectionMode = ConnectionModes.Active
                    End If
                    FtpClient.KeepAlive = True
                    FtpClient.KeepAliveInterval = 30
                    FtpClient.TimeOutInterval = 100
                    If FtpClient.Connect = False Then
                        FtpClient = Nothing '接続できなかった
                        GoTo FtpConnectErr
                    End If
                ElseIf FtpClient.Connected = False Then
                    FtpClient.KeepAlive = True
                    FtpClient.KeepAliveInterval = 30
                    FtpClient.TimeOutInterval = 100
                    If FtpClient.Connect = False Then
                        FtpClient = Nothing '接続できなかった
                        GoTo FtpConnectErr
                    End If
                End If
                ' Waits for Connected for up to 200 polls of 50 ms, about 10 seconds, before
                ' taking the FTP error path.
                Dim convptr As Long = 0
                Do
                    If FtpClient.Connected Then
                        Exit Do
                    End If
                    convptr = convptr + 1
                    System.Threading.Thread.Sleep(50)
                    If convptr > 200 Then '接続されたことを確認するまで一応の時間を設定しておく
                        GoTo FtpConnectErr
                    End If
                Loop
                ' From here on, a transfer failure goes to WaitErr, which shows "Upload Waiting."
                ' and pauses like a connection error.
                CurrentDirectory = New MELVALOR.IO.DirectoryInfo(FtpClient, PathText)
                StatusLabel.Text = "Uploading..." '送信中を表示
                On Error GoTo WaitErr
                ' The album page is uploaded only for level 2 changes, when album or artist
                ' changed. A new song on the same album leaves the page already on the server.
                If ChangeFlg > 1 Then
                    If HtmlNameText <> "" Then
                        Dim updir2 As IO.FileInfo = New IO.FileInfo(GetAppPath() & HtmlNameText)
                        Dim updir3 As String = CurrentDirectory.FullName & updir2.Name
                        Dim toFile2 As MELVALOR.IO.FileInfo = New MELVALOR.IO.FileInfo(CurrentDirectory.FtpClient, updir3)
                        fromStream = New System.IO.FileStream(updir2.FullName, IO.FileMode.Open)
                        If fromStream IsNot Nothing Then
                            toFile2.ReadFrom(fromStream)
                            fromStream.Close()
                            fromStream = Nothing
                        End If
                    End If
                End If
                StatusLabel.Text = "Uploading...."
            End If
            ' The playlist page is regenerated locally whenever a change is processed, and
            ' uploaded when FTP is on; the stylesheet goes first, once per run.
            If PlaylistNameText <> "" Then
                If FTPUploadUse = True Then
                    If firstupflg = False Then
                        If IO.File.Exists(GetAppPath() & "nowtunes.css") Then
                            Dim updir4 As IO.FileInfo = New IO.FileInfo(GetAppPath() & "nowtunes.css")
                            Dim updir5 As String = CurrentDirectory.FullName & updir4.Name
                            Dim toFile3 As MELVALOR.IO.FileInfo = New MELVALOR.IO.FileInfo(CurrentDirectory.FtpClient, updir5)
                            fromStream = New System.IO.FileStream(updir4.FullName, IO.FileMode.Open)
                            If fromStream IsNot Nothing Then
                                toFile3.ReadFrom(fromStream)
                                fromStream.Close()
                                fromStream = Nothing
                            End If
                        End If
                        firstupflg = True
                    End If
                End If
                SaveListHtml(PlaylistNameText)
                If FTPUploadUse = True Then
                    Dim updir As IO.FileInfo = New IO.FileInfo(GetAppPath() & PlaylistNameText)
                    Dim updir0 As String = CurrentDirectory.FullName & updir.Name
                    Dim toFile As MELVALOR.IO.FileInfo = New MELVALOR.IO.FileInfo(CurrentDirectory.FtpClient, updir0)
                    fromStream = New System.IO.FileStream(updir.FullName, IO.FileMode.Open)
                    If fromStream IsNot Nothing Then
                        toFile.ReadFrom(fromStream)
                        fromStream.Close()
                        fromStream = Nothing
                    End If
                End If
            End If
            If FTPUploadUse = True Then
                StatusLabel.Text = "Uploading....."
                If PngNameText <> "" Then
                    ' The image currently shown, just produced by DrawPngPicture, is saved as JPEG
                    ' when the name ends in "jpg" and as PNG otherwise. The image file is written
                    ' only here, so with FTP off no image file is produced.
                    If PngNameText.Substring(PngNameText.Length - 3) = "jpg" Then
                        PictureBox1.Image.Save(GetAppPath() & PngNameText, System.Drawing.Imaging.ImageFormat.Jpeg)
                    Else
                        PictureBox1.Image.Save(GetAppPath() & PngNameText, System.Drawing.Imaging.ImageFormat.Png)
                    End If
                    Dim updir As IO.FileInfo = New IO.FileInfo(GetAppPath() & PngNameText)
                    Dim updir2 As String = CurrentDirectory.FullName & updir.Name
                    Dim toFile As MELVALOR.IO.FileInfo = New MELVALOR.IO.FileInfo(CurrentDirectory.FtpClient, updir2)
                    fromStream = New System.IO.FileStream(updir.FullName, IO.FileMode.Open)
                    If fromStream IsNot Nothing Then
                        toFile.ReadFrom(fromStream)
                        fromStream.Close()
                        fromStream = Nothing
                    End If
                End If
                StatusLabel.Text = "Upload Success." '送信完了を表示
            End If
            ' From here the picture shows a processed track, so the context menu may open the
            ' written files.
            TemporaryDisp = False
        Else
            DrawPngPicture(newsong0, newsinger0, newalbum0, newrate0, artflg, artfmt)
        End If
        reentryflg = False
        Exit Sub
' General error exit. It forgets the processed and waiting track so the next tick treats it as
' new, closes any open local stream, drops the FTP client and releases the reentry guard.
TickErr:
        nowalbum = ""
        nowsinger = ""
        nowsong = ""
        waitalbum = ""
        waitsinger = ""
        waitsong = ""
        If objStreamWriter1 IsNot Nothing Then
            objStreamWriter1.Close()
            objStreamWriter1 = Nothing
        End If
        If fromStream IsNot Nothing Then
            fromStream.Close()
            fromStream = Nothing
        End If
        reentryflg = False
        If FtpClient IsNot Nothing Then
            FtpClient = Nothing
        End If
        Exit Sub
' Connection failure: the same reset as TickErr, plus WaitCount 4 to skip the next few ticks
' before reconnecting.
FtpConnectErr:
        StatusLabel.Text = "ftp接続エラー"
        WaitCount = 4
        nowalbum = ""
        nowsinger = ""
        nowsong = ""
        waitalbum = ""
        waitsinger = ""
        waitsong = ""
        If objStreamWriter1 IsNot Nothing Then
            objStreamWriter1.Close()
            objStreamWriter1 = Nothing
        End If
        If fromStream IsNot Nothing Then
            fromStream.Close()
            fromStream = Nothing
        End If
        reentryflg = False
        If FtpClient IsNot Nothing Then
            FtpClient = Nothing
        End If
        Exit Sub
' Transfer failure after connecting: the same reset and pause as a connection failure.
WaitErr:
        StatusLabel.Text = "Upload Waiting."
        WaitCount = 4
        nowalbum = ""
        nowsinger = ""
        nowsong = ""
        waitalbum = ""
        waitsinger = ""
        waitsong = ""
        If objStreamWriter1 IsNot Nothing Then
            objStreamWriter1.Close()
            objStreamWriter1 = Nothing
        End If
        If fromStream IsNot Nothing Then
            fromStream.Close()
            fromStream = Nothing
        End If
        reentryflg = False
        If FtpClient IsNot Nothing Then
            FtpClient = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Opens the settings dialog. The link is stopped and FTP dropped first, so afterwards the link
    ''' must be started again and the next upload reconnects with the new server settings. Every
    ''' setting is then reread with the same ranges as OnLoad. A non-numeric value in a numeric
    ''' setting jumps to ButtonErr and leaves the settings after it unchanged.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error GoTo ButtonErr
        WaitCount = 0
        StatusLabel.Text = ""
        nowalbum = ""
        nowsinger = ""
        nowsong = ""
        waitalbum = ""
        waitsinger = ""
        waitsong = ""
        If FtpClient IsNot Nothing Then
            StatusLabel.Text = "FTP終了処理中..."
            FtpClient = Nothing
            StatusLabel.Text = ""
        End If
        If iTunesLink Then
            Timer1.Enabled = False
            iTunesApp = Nothing
            Button1.Text = "iTunes連携開始"
            MenuItem8.Text = "連携開始"
            StatusLabel.Text = ""
            iTunesLink = False
        End If
        Dim frm2 As Form2 = New Form2
        frm2.ShowDialog(Me)
        frm2.Dispose()
        ' Redraws the base image alone with the current PNG settings and marks the picture as not
        ' showing a processed track.
        DrawPngPicture("", "", "", "", False, 0)
        TemporaryDisp = True
        ServerText = GetINIValue("FTP", "Server", "", GetAppPath() & "NowTunes.ini")
        UserText = GetINIValue("FTP", "UserName", "", GetAppPath() & "NowTunes.ini")
        PassText = GetINIValue("FTP", "Password", "", GetAppPath() & "NowTunes.ini")
        PassText = DecodePassword(PassText, "__NowTunes")
        PathText = GetINIValue("FTP", "Path", "", GetAppPath() & "NowTunes.ini")
        HtmlNameText = GetINIValue("FTP", "HtmlName", "", GetAppPath() & "NowTunes.ini")
        PngNameText = GetINIValue("FTP", "PNGName", "", GetAppPath() & "NowTunes.ini")
        PlaylistNameText = GetINIValue("FTP", "PlaylistName", "", GetAppPath() & "NowTunes.ini")
        Dim maxstr As String
        Dim maxvar As Long
        ' Out-of-range values fall back: PlaylistMax outside 1..100 becomes 100, NonUploadRate
        ' outside 0..5 becomes 0, and UploadWaitTime outside 0..60 becomes 0.
        maxstr = GetINIValue("FTP", "PlaylistMax", "100", GetAppPath() & "NowTunes.ini")
        maxvar = CLng(maxstr)
        If maxvar < 1 Or maxvar > 100 Then
            maxvar = 100
        End If
        PlayListMax = maxvar
        Dim usestr As String
        usestr = GetINIValue("FTP", "FTPUse", "1", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            FTPUploadUse = True
        Else
            FTPUploadUse = False
        End If
        usestr = GetINIValue("FTP", "NonUploadUse", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            NonUploadUse = -1
        Else
            NonUploadUse = 0
        End If
        usestr = GetINIValue("PlayList", "CharCode", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            list_CharCode = 1
        Else
            list_CharCode = 0
        End If
        usestr = GetINIValue("FTP", "NonUploadRate", "0", GetAppPath() & "NowTunes.ini")
        maxvar = CLng(usestr)
        If maxvar < 0 Or maxvar > 5 Then
            maxvar = 0
        End If
        NonUploadRateVal = maxvar
        AmazonText = GetINIValue("Amazon", "AssociateID", "YOUR_ASSOCIATE_TAG", GetAppPath() & "NowTunes.ini")
        usestr = GetINIValue("Amazon", "NotUse", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            AmazonNotUse = True
        Else
            AmazonNotUse = False
        End If
        usestr = GetINIValue("FTP", "UploadWaitUse", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            UploadWaitUse = True
        Else
            UploadWaitUse = False
        End If
        usestr = GetINIValue("FTP", "UploadWaitTime", "0", GetAppPath() & "NowTunes.ini")
        maxvar = CLng(usestr)
        If maxvar < 0 Or maxvar > 60 Then
            maxvar = 0
        End If
        UploadWaitTime = maxvar
        usestr = GetINIValue("Amazon", "ArtWorkGet", "1", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            ArtWorkGet = True
        Else
            ArtWorkGet = False
        End If
        usestr = GetINIValue("Amazon", "ArtWorkSave", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            ArtWorkSave = True
        Else
            ArtWorkSave = False
        End If
        ' ArtworkReplace is on for any value other than "0"; the replacement file defaults to
        ' noimage.png beside the program.
        usestr = GetINIValue("PNG", "ArtworkReplace", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "0" Then
            ArtworkReplace = False
            ArtworkReplaceFName = ""
        Else
            ArtworkReplace = True
            ArtworkReplaceFName = GetINIValue("PNG", "ReplaceFName", GetAppPath() & "noimage.png", GetAppPath() & "NowTunes.ini")
        End If
        usestr = GetINIValue("FTP", "ActiveMode", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "0" Then
            FTPActiveMode = False
        Else
            FTPActiveMode = True
        End If
        Exit Sub
ButtonErr:
    End Sub

    ''' <summary>
    ''' Reads one INI value through a 1024-character buffer, so longer values come back cut short; a
    ''' missing key or file yields Def.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Def As String, ByVal ININame As String) As String
        Dim temp As UInt32
        Dim rStr As New System.Text.StringBuilder(1024)
        temp = GetPrivateProfileString(Section, KEY, Def, rStr, Convert.ToUInt32(rStr.Capacity), ININame)
        GetINIValue = rStr.ToString
    End Function

    ''' <summary>
    ''' Final cleanup after the window has closed; errors here are ignored.
    ''' </summary>
    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        On Error GoTo ClosErr
        If FtpClient IsNot Nothing Then
            StatusLabel.Text = "FTP終了処理中..."
            FtpClient = Nothing
            StatusLabel.Text = ""
        End If
        If iTunesLink = True Then
            Timer1.Enabled = False
            iTunesApp = Nothing
            iTunesLink = False
        End If
        Exit Sub
ClosErr:
    End Sub

    ''' <summary>
    ''' Renders the status image. It reloads the base image from PNGFName, draws song, artist, album
    ''' and stars at their configured positions and fonts, then draws the artwork file chosen by
    ''' artfmt. Every setting is read from NowTunes.ini on each call, so edits apply on the next
    ''' draw. Empty strings with artflg False yield the base image alone. It returns True when it
    ''' completes; errors propagate to the caller.
    ''' </summary>
    Private Function DrawPngPicture(ByVal songname As String, ByVal artistname As String, ByVal albumname As String, ByVal ratename As String, ByVal artflg As Boolean, ByVal artfmt As Long) As Boolean
        Dim pngfname As String = GetINIValue("PNG", "PNGFName", GetAppPath() & "basemini_g.png", GetAppPath() & "NowTunes.ini")
        Dim songshadow As String = GetINIValue("PNG", "SongShadow", "1", GetAppPath() & "NowTunes.ini")
        Dim albumshadow As String = GetINIValue("PNG", "AlbumShadow", "0", GetAppPath() & "NowTunes.ini")
        Dim artistshadow As String = GetINIValue("PNG", "ArtistShadow", "0", GetAppPath() & "NowTunes.ini")
        Dim rateshadow As String = GetINIValue("PNG", "RateShadow", "0", GetAppPath() & "NowTunes.ini")
        Dim songfontx As Long = CLng(GetINIValue("PNG", "SongX", "39", GetAppPath() & "NowTunes.ini"))
        Dim songfonty As Long = CLng(GetINIValue("PNG", "SongY", "9", GetAppPath() & "NowTunes.ini"))
        Dim songfontlen As Long = CLng(GetINIValue("PNG", "SongMax", "22", GetAppPath() & "NowTunes.ini"))
        Dim songdisp As Long = CLng(GetINIValue("PNG", "SongDisp", "1", GetAppPath() & "NowTunes.ini"))
        Dim albumfontx As Long = CLng(GetINIValue("PNG", "AlbumX", "73", GetAppPath() & "NowTunes.ini"))
        Dim albumfonty As Long = CLng(GetINIValue("PNG", "AlbumY", "43", GetAppPath() & "NowTunes.ini"))
        Dim albumfontlen As Long = CLng(GetINIValue("PNG", "AlbumMax", "16", GetAppPath() & "NowTunes.ini"))
        Dim albumdisp As Long = CLng(GetINIValue("PNG", "AlbumDisp", "1", GetAppPath() & "NowTunes.ini"))
        Dim artistfontx As Long = CLng(GetINIValue("PNG", "ArtistX", "44", GetAppPath() & "NowTunes.ini"))
        Dim artistfonty As Long = CLng(GetINIValue("PNG", "ArtistY", "26", GetAppPath() & "NowTunes.ini"))
        Dim artistfontlen As Long = CLng(GetINIValue("PNG", "ArtistMax", "18", GetAppPath() & "NowTunes.ini"))
        Dim artistdisp As Long = CLng(GetINIValue("PNG", "ArtistDisp", "1", GetAppPath() & "NowTunes.ini"))
        Dim ratefontx As Long = CLng(GetINIValue("PNG", "RateX", "18", GetAppPath() & "NowTunes.ini"))
        Dim ratefonty As Long = CLng(GetINIValue("PNG", "RateY", "40", GetAppPath() & "NowTunes.ini"))
        Dim ratefontlen As Long = CLng(GetINIValue("PNG", "RateMax", "0", GetAppPath() & "NowTunes.ini"))
        Dim ratedisp As Long = CLng(GetINIValue("PNG", "RateDisp", "1", GetAppPath() & "NowTunes.ini"))
        '曲表示フォント設定
        Dim fnamesong As String
        Dim fsizesong As Single
        Dim fcolorsong As System.Drawing.Color
        fnamesong = GetINIValue("PNG", "SongFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        fsizesong = CSng(GetINIValue("PNG", "SongFontSize", "12", GetAppPath() & "NowTunes.ini"))
        fcolorsong = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "SongFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))
        'アルバム表示フォント設定
        Dim fnamealbum As String
        Dim fsizealbum As Single
        Dim fcoloralbum As System.Drawing.Color
        fnamealbum = GetINIValue("PNG", "AlbumFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        fsizealbum = CSng(GetINIValue("PNG", "AlbumFontSize", "11", GetAppPath() & "NowTunes.ini"))
        fcoloralbum = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "AlbumFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))
        'アーティスト表示フォント設定
        Dim fnameartist As String
        Dim fsizeartist As Single
        Dim fcolorartist As System.Drawing.Color
        fnameartist = GetINIValue("PNG", "ArtistFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        fsizeartist = CSng(GetINIValue("PNG", "ArtistFontSize", "11", GetAppPath() & "NowTunes.ini"))
        fcolorartist = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "ArtistFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))
        'レート表示フォント設定
        Dim fnamerate As String
        Dim fsizerate As Single
        Dim fcolorrate As System.Drawing.Color
        fnamerate = GetINIValue("PNG", "RateFontName", "MS UI Gothic", GetAppPath() & "NowTunes.ini")
        fsizerate = CSng(GetINIValue("PNG", "RateFontSize", "8", GetAppPath() & "NowTunes.ini"))
        fcolorrate = System.Drawing.ColorTranslator.FromHtml(GetINIValue("PNG", "RateFontColor", "#FFFFFF", GetAppPath() & "NowTunes.ini"))
        ' When the base image file is missing, the picture box keeps whatever it showed before.
        If IO.File.Exists(pngfname) Then
            Dim strTrackNameText As String
            Dim strSingerNameText As String
            Dim strAlbumNameText As String
            Dim strRateNameText As String
            ' Disposing the previous image releases the file lock that Image.FromFile holds; the
            ' new image becomes the drawing surface for every field below.
            If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
            PictureBox1.Image = Image.FromFile(pngfname)
            Dim gra As Graphics = Graphics.FromImage(PictureBox1.Image)
            ' Each field is drawn only when it is non-empty and its Disp setting is 1. A Max
            ' setting above 0 cuts the text to that many Shift_JIS bytes through LeftB. With
            ' Shadow 1, the text is drawn in black at X,Y and again in its colour one pixel right
            ' and down.
            If songname <> "" And songdisp = 1 Then
                Dim font1 As New Drawing.Font(fnamesong, fsizesong)
                strTrackNameText = songname '描画する規定文字列　含む
                If songfontlen > 0 Then
                    strTrackNameText = LeftB(strTrackNameText, songfontlen)
                End If
                If songshadow = 1 Then
                    gra.DrawString(strTrackNameText, font1, System.Drawing.Brushes.Black, songfontx, songfonty)
                    gra.DrawString(strTrackNameText, font1, New SolidBrush(fcolorsong), songfontx + 1, songfonty + 1)
                Else
                    gra.DrawString(strTrackNameText, font1, New SolidBrush(fcolorsong), songfontx, songfonty)
                End If
                font1.Dispose()
            End If
            If artistname <> "" And artistdisp = 1 Then
                Dim font2 As New Drawing.Font(fnameartist, fsizeartist)
                strSingerNameText = artistname '描画する規定文字列　含む
                If artistfontlen > 0 Then
                    strSingerNameText = LeftB(strSingerNameText, artistfontlen)
                End If
                If artistshadow = 1 Then
                    gra.DrawString(strSingerNameText, font2, System.Drawing.Brushes.Black, artistfontx, artistfonty)
                    gra.DrawString(strSingerNameText, font2, New SolidBrush(fcolorartist), artistfontx + 1, artistfonty + 1)
                Else
                    gra.DrawString(strSingerNameText, font2, New SolidBrush(fcolorartist), artistfontx, artistfonty)
                End If
                font2.Dispose()
            End If
            If albumname <> "" And albumdisp = 1 Then
                Dim font3 As New Drawing.Font(fnamealbum, fsizealbum)
                strAlbumNameText = albumname
                If albumfontlen > 0 Then
                    strAlbumNameText = LeftB(strAlbumNameText, albumfontlen)
                End If
                If albumshadow = 1 Then
                    gra.DrawString(strAlbumNameText, font3, System.Drawing.Brushes.Black, albumfontx, albumfonty)
                    gra.DrawString(strAlbumNameText, font3, New SolidBrush(fcoloralbum), albumfontx + 1, albumfonty + 1)
                Else
                    gra.DrawString(strAlbumNameText, font3, New SolidBrush(fcoloralbum), albumfontx, albumfonty)
                End If
                font3.Dispose()
            End If
            If ratename <> "" And ratedisp = 1 Then
                Dim font5 As New Drawing.Font(fnamerate, fsizerate)
                strRateNameText = ratename
                If ratefontlen > 0 Then
                    strRateNameText = LeftB(strRateNameText, ratefontlen)
                End If
                If rateshadow = 1 Then
                    gra.DrawString(strRateNameText, font5, System.Drawing.Brushes.Black, ratefontx, ratefonty)
                    gra.DrawString(strRateNameText, font5, New SolidBrush(fcolorrate), ratefontx + 1, ratefonty + 1)
                Else
                    gra.DrawString(strRateNameText, font5, New SolidBrush(fcolorrate), ratefontx, ratefonty)
                End If
                font5.Dispose()
            End If
            ' Artwork is drawn only when artflg is True and ArtworkDisp is 1; the box defaults to
            ' 32 by 32 at (6, 6).
            If artflg = True Then
                Dim artworkdisp As Long = CLng(GetINIValue("PNG", "ArtworkDisp", "1", GetAppPath() & "NowTunes.ini"))
                If artworkdisp = "1" Then
                    Dim artworkx As Long = CLng(GetINIValue("PNG", "ArtworkX", "6", GetAppPath() & "NowTunes.ini"))
                    Dim artworky As Long = CLng(GetINIValue("PNG", "ArtworkY", "6", GetAppPath() & "NowTunes.ini"))
                    Dim artworkw As Long = CLng(GetINIValue("PNG", "ArtworkWidth", "32", GetAppPath() & "NowTunes.ini"))
                    Dim artworkh As Long = CLng(GetINIValue("PNG", "ArtworkHeight", "32", GetAppPath() & "NowTunes.ini"))
                    Dim artworkauto As Long = CLng(GetINIValue("PNG", "ArtworkAutoSize", "1", GetAppPath() & "NowTunes.ini"))
                    Dim strfilename As String = ""
                    Dim imgaspect As Long
                    ' These file names match the ones Timer1_Tick writes for each artfmt value.
                    Select Case artfmt
                        Case 0
                            strfilename = GetAppPath() & "__aw.bmp"
                        Case 1
                            strfilename = GetAppPath() & "__aw.jpg"
                        Case 2
                            strfilename = GetAppPath() & "__aw.png"
                    End Select
                    If strfilename <> "" Then
                        If IO.File.Exists(strfilename) Then
                            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(strfilename)
                            ' Auto size fits the image inside the box and keeps its aspect ratio.
                            ' With a 32 by 32 box, a 200 by 100 image gets a height of 100 × 32 /
                            ' 200 = 16 and is drawn 32 by 16; a 100 by 200 image gets a width of
                            ' 16. When the scaled side would not be smaller than the box, the
                            ' other side is scaled from the box instead.
                            If artworkauto = 1 Then
                                If img.Width > img.Height Then
                                    imgaspect = img.Height * (CDbl(artworkw) / img.Width)
                                    If imgaspect < artworkh Then
                                        artworkh = imgaspect
                                    Else
                                        artworkw = img.Width * (CDbl(artworkh) / img.Height)
                                        artworkh = img.Height * (CDbl(artworkw) / img.Width)
                                    End If
                                Else
                                    imgaspect = img.Width * (CDbl(artworkh) / img.Height)
                                    If imgaspect < artworkw Then
                                        artworkw = imgaspect
                                    Else
                                        artworkh = img.Height * (CDbl(artworkw) / img.Width)
                                        artworkw = img.Width * (CDbl(artworkh) / img.Height)
                                    End If
                                End If
                            End If
                            gra.DrawImage(img, artworkx, artworky, artworkw, artworkh)
                            img.Dispose()
                        End If
                    End If
                End If
                PictureBox1.Invalidate()
            End If
            gra.Dispose()
        End If
        DrawPngPicture = True
    End Function
    '指定されたバイト数内に収まる最大の文字列を返す
    Private Shared Function LeftB(ByVal srcstr As String, ByVal leng As Long) As String
        ' Returns the longest prefix of srcstr whose Shift_JIS byte count fits in leng, plus "…"
        ' when anything was cut, so the result can exceed leng by the ellipsis. With leng 6 and
        ' "あいうえ" (8 bytes), the prefixes measure 0, 2, 4, 6 and then 8, giving "あいう…". i starts at
        ' 0 and keeps its value across loop passes.
        Dim strLenB As Long
        Dim leftstr As String
        strLenB = LenB(srcstr)
        If leng >= strLenB Then
            LeftB = srcstr
            Exit Function
        End If
        While (1 = 1)
            Dim i As Long
            leftstr = Strings.Left(srcstr, i)
            If LenB(leftstr) > leng Then
                If i > 0 Then
                    LeftB = Strings.Left(srcstr, i - 1) & "…"
                Else
                    LeftB = ""
                End If
                Exit Function
            End If
            i = i + 1
        End While
    End Function
    '指定された文字列のバイト数を返す関数
    Private Shared Function LenB(ByVal srcstr As String) As Integer
        ' Code page 932 is Shift_JIS: ASCII counts one byte, full-width Japanese characters two.
        Return System.Text.Encoding.GetEncoding(932).GetByteCount(srcstr)
    End Function

    ''' <summary>
    ''' Before the form closes, it stores the window position and size, writes the played list to
    ''' NPlist.dat and stops both timers.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim li0, li1, li2, li3 As Long
        li0 = Me.Left
        li1 = Me.Top
        li2 = Me.Width
        li3 = Me.Height
        SetINIValue("Window", "MainPosX", CStr(li0), GetAppPath() & "NowTunes.ini")
        SetINIValue("Window", "MainPosY", CStr(li1), GetAppPath() & "NowTunes.ini")
        SetINIValue("Window", "MainPosW", CStr(li2), GetAppPath() & "NowTunes.ini")
        SetINIValue("Window", "MainPosH", CStr(li3), GetAppPath() & "NowTunes.ini")
        SaveListData("NPlist.dat")
        If FtpClient IsNot Nothing Then
            FtpClient = Nothing
        End If
        Timer1.Enabled = False
        Timer2.Enabled = False
        iTunesApp = Nothing
    End Sub

    ''' <summary>
    ''' Writes one INI value; returns True when the write reported success.
    ''' </summary>
    Public Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean
        Dim temp As Long
        temp = WritePrivateProfileString(Section, KEY, Value, ININame)
        SetINIValue = CBool(temp)
    End Function

    ''' <summary>
    ''' Appends a played track to the list, ignoring a track whose album, artist and title all equal
    ''' the newest entry. When 100 entries exist, entries 2..100 move down one slot, dropping the
    ''' oldest, and the new one goes to slot 100. The date and time come from the clock at the
    ''' moment of the call.
    ''' </summary>
    Public Sub SaveSongList(ByVal newalbum0 As String, ByVal newsinger0 As String, ByVal newsong0 As String, ByVal newrate0 As String, ByVal compilation As Boolean, ByVal genre As String)
        If list_count > 0 Then
            If list_album(list_count) = newalbum0 And _
                list_artist(list_count) = newsinger0 And list_song(list_count) = newsong0 Then
                Return
            End If
        End If
        Dim dt As DateTime
        If list_count < 100 Then
            list_count = list_count + 1
        Else
            Dim cnt As Long
            For cnt = 2 To 100
                list_album(cnt - 1) = list_album(cnt)
                list_song(cnt - 1) = list_song(cnt)
                list_artist(cnt - 1) = list_artist(cnt)
                list_date(cnt - 1) = list_date(cnt)
                list_time(cnt - 1) = list_time(cnt)
                list_myrate(cnt - 1) = list_myrate(cnt)
                list_compilation(cnt - 1) = list_compilation(cnt)
                list_genre(cnt - 1) = list_genre(cnt)
            Next
            list_count = 100
        End If
        list_album(list_count) = newalbum0
        list_song(list_count) = newsong0
        list_artist(list_count) = newsinger0
        list_myrate(list_count) = newrate0
        ' Compilation is stored as "1" or "0" in a string array, which WriteLineByType compares
        ' against "1".
        If compilation = True Then
            list_compilation(list_count) = 1
        Else
            list_compilation(list_count) = 0
        End If
        list_genre(list_count) = genre
        dt = Now()
        list_date(list_count) = Format(dt, "yyyy/MM/dd")
        list_time(list_count) = Format(dt, "HH:mm")
    End Sub

    ''' <summary>
    ''' Writes each entry as nine key lines starting with "no=", the layout LoadListData reads. The
    ''' encoding follows list_CharCode and must match the one in effect when the file is read back.
    ''' </summary>
    Public Sub SaveListData(ByVal DataFName As String)
        Dim SaveCount As Long
        Dim objStreamWriter1 As IO.StreamWriter
        If list_CharCode = 0 Then
            objStreamWriter1 = New IO.StreamWriter(GetAppPath() & DataFName, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Else
            objStreamWriter1 = New IO.StreamWriter(GetAppPath() & DataFName, False, System.Text.Encoding.GetEncoding("UTF-8"))
        End If
        For SaveCount = 1 To list_count
            objStreamWriter1.WriteLine("no=" & SaveCount)
            objStreamWriter1.WriteLine("al=" & list_album(SaveCount))
            objStreamWriter1.WriteLine("so=" & list_song(SaveCount))
            objStreamWriter1.WriteLine("ar=" & list_artist(SaveCount))
            objStreamWriter1.WriteLine("mr=" & list_myrate(SaveCount))
            objStreamWriter1.WriteLine("dt=" & list_date(SaveCount))
            objStreamWriter1.WriteLine("tm=" & list_time(SaveCount))
            objStreamWriter1.WriteLine("cm=" & list_compilation(SaveCount))
            objStreamWriter1.WriteLine("gr=" & list_genre(SaveCount))
        Next
        objStreamWriter1.Close()
        objStreamWriter1 = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the list from a file written by SaveListData. Each "no=" line opens the next slot,
    ''' the following prefixed lines fill that slot, and unknown lines are ignored. Reading stops at
    ''' a 101st "no=", so at most 100 entries load. A missing file leaves the list as it was.
    ''' </summary>
    Public Sub LoadListData(ByVal DataFName As String)
        If IO.File.Exists(GetAppPath() & DataFName) = False Then
            Exit Sub
        End If
        Dim objStreamReader1 As IO.StreamReader
        If list_CharCode = 0 Then
            objStreamReader1 = New IO.StreamReader(GetAppPath() & DataFName, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Else
            objStreamReader1 = New IO.StreamReader(GetAppPath() & DataFName, System.Text.Encoding.GetEncoding("UTF-8"))
        End If
        ' Lines before the first "no=" land in slot 0, outside the used range.
        list_count = 0
        Dim strtitle As String
        Do
            strtitle = objStreamReader1.ReadLine()
            If strtitle Is Nothing Then
                Exit Do
            End If
            Dim strhead As String
            strhead = Strings.Left(strtitle, 3)
            If strhead = "no=" Then
                If list_count >= 100 Then
                    Exit Do
                Else
                    list_count = list_count + 1
                End If
            ElseIf strhead = "al=" Then
                list_album(list_count) = Mid(strtitle, 4)
            ElseIf strhead = "so=" Then
                list_song(list_count) = Mid(strtitle, 4)
            ElseIf strhead = "ar=" Then
                list_artist(list_count) = Mid(strtitle, 4)
            ElseIf strhead = "dt=" Then
                ' Keeps only the first 10 characters, the length of yyyy/MM/dd.
                list_date(list_count) = Mid(strtitle, 4, 10)
            ElseIf strhead = "tm=" Then
                list_time(list_count) = Mid(strtitle, 4)
            ElseIf strhead = "mr=" Then
                list_myrate(list_count) = Mid(strtitle, 4)
            ElseIf strhead = "cm=" Then
                list_compilation(list_count) = Mid(strtitle, 4)
            ElseIf strhead = "gr=" Then
                list_genre(list_count) = Mid(strtitle, 4)
            End If
        Loop
        objStreamReader1.Close()
        objStreamReader1 = Nothing
    End Sub

    ''' <summary>
    ''' Writes the playlist page: a header row of the chosen columns, then one row per entry, newest
    ''' first, limited to the newest PlayListMax entries. The encoding and charset meta follow
    ''' list_CharCode. In iTunes Store mode, a jump(a,b,c) script picks one of three differently
    ''' escaped search terms by browser.
    ''' </summary>
    Public Sub SaveListHtml(ByVal HtmlName As String)
        Dim randsec As Object
        Dim oStreamWriter As IO.StreamWriter
        ' Default visibility of the seven column slots when DispNN is missing: MyRate (4) and Time
        ' (6) are hidden, the others are shown.
        Dim tdint() As Long = {1, 1, 1, 1, 0, 1, 0}
        Dim tdstring As String
        Dim tdread As Long, retd As Long
        Dim tditem As String
        Dim randomno As Integer
        If list_CharCode = 0 Then
            oStreamWriter = New IO.StreamWriter(GetAppPath() & HtmlName, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Else
            oStreamWriter = New IO.StreamWriter(GetAppPath() & HtmlName, False, System.Text.Encoding.GetEncoding("UTF-8"))
        End If
        oStreamWriter.WriteLine("<html>")
        oStreamWriter.WriteLine("<head>")
        If list_CharCode = 0 Then
            oStreamWriter.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=Shift_JIS"">")
        Else
            oStreamWriter.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">")
        End If
        oStreamWriter.WriteLine("<title>NowTunes Playlist</title>")
        oStreamWriter.WriteLine("<link rel=""stylesheet"" href=""nowtunes.css"" type=""text/css"" />")
        If AmazonNotUse Then
            oStreamWriter.WriteLine("<script language=""JavaScript""><!--")
            oStreamWriter.WriteLine("function jump(a,b,c)")
            oStreamWriter.WriteLine("{")
            oStreamWriter.WriteLine("jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term="" + c;")
            oStreamWriter.WriteLine("if (document.all) jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term="" + a;")
            oStreamWriter.WriteLine("if (navigator.userAgent.indexOf(""Safari"")!=-1) jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term="" + b;")
            oStreamWriter.WriteLine("if (navigator.userAgent.indexOf(""Opera"")!=-1) jpURL = ""itms://phobos.apple.com/WebObjects/MZSearch.woa/wa/com.apple.jingle.search.DirectAction/search?term="" + b;")
            oStreamWriter.WriteLine("location.href = jpURL;")
            oStreamWriter.WriteLine("}")
            oStreamWriter.WriteLine("// --></script>")
        End If
        oStreamWriter.WriteLine("</head>")
        oStreamWriter.WriteLine("<body>")
        oStreamWriter.WriteLine("<table class=""nowtunes_table"" summary=""NowTunes Playlist"">")
        oStreamWriter.WriteLine("<caption class=""nowtunes_head"">NowTunes Playlist</caption>")
        oStreamWriter.WriteLine("<tr class=""nowtunes_trh"">")
        For tdread = 0 To 6
            ' Key names are zero-padded, so slot 3 reads Disp03 and Item03. ItemNN chooses which
            ' of the seven items appears in that slot and defaults to the slot number; a
            ' non-numeric value skips the slot.
            tditem = GetINIValue("PlayList", "Disp" & Strings.Right("0" & tdread, 2), "", GetAppPath() & "NowTunes.ini")
            If tditem = "1" Or (tditem = "" And tdint(tdread) = 1) Then
                tdstring = GetINIValue("PlayList", "Item" & Strings.Right("0" & tdread, 2), CStr(tdread), GetAppPath() & "NowTunes.ini")
                If tdstring <> "" Then
                    If IsNumeric(tdstring) Then
                        retd = CLng(tdstring)
                        oStreamWriter.WriteLine("<th class=""nowtunes_th"">" & playitemlist(retd) & "</th>")
                    End If
                End If
            End If
        Next
        oStreamWriter.WriteLine("</tr>")
        Dim starnum As Long, count As Long, conv As Long
        ' Example: 100 entries and PlayListMax 30 give starnum 71, so rows for entries 100 down to
        ' 71 are written.
        If list_count < PlayListMax Then
            starnum = 1
        Else
            starnum = list_count - PlayListMax + 1
        End If
        For count = list_count To starnum Step -1
            ' conv is the 1-based row position, used to alternate the nowtunes_tr0 and
            ' nowtunes_tr1 classes.
            conv = list_count - count + 1
            If conv Mod 2 = 0 Then
                oStreamWriter.WriteLine("<tr class=""nowtunes_tr0"">")
            Else
                oStreamWriter.WriteLine("<tr class=""nowtunes_tr1"">")
            End If
            ' A fresh random number for each row chooses the tag in that row's Amazon links, the
            ' same way as on the album page.
            randsec = New System.Random
            randomno = randsec.Next(1, 10)
            For tdread = 0 To 6
                tditem = GetINIValue("PlayList", "Disp" & Strings.Right("0" & tdread, 2), "", GetAppPath() & "NowTunes.ini")
                If tditem = "1" Or (tditem = "" And tdint(tdread) = 1) Then
                    tdstring = GetINIValue("PlayList", "Item" & Strings.Right("0" & tdread, 2), CStr(tdread), GetAppPath() & "NowTunes.ini")
                    If tdstring <> "" Then
                        If IsNumeric(tdstring) Then
                            retd = CLng(tdstring)
                            WriteLineByType(oStreamWriter, retd, count, randomno)
                        End If
                    End If
                End If
            Next
            oStreamWriter.WriteLine("</tr>")
        Next
        oStreamWriter.WriteLine("</table>")
        oStreamWriter.WriteLine("<BR>")
        oStreamWriter.WriteLine("<div class=""nowtunes_copyright"">")
        oStreamWriter.WriteLine("Powered by <a href=""http://nowtunes-home.example/"">NowTunes</a><BR>")
        oStreamWriter.WriteLine("</div>")
        oStreamWriter.WriteLine("</body>")
        oStreamWriter.WriteLine("</html>")
        oStreamWriter.Close()
        oStreamWriter = Nothing

    End Sub
    ''' <summary>
    ''' Writes one table cell for list entry LineNo. OutputType 0 is the row number counted from the
    ''' newest entry (list_count − LineNo + 1, so the newest is 1). Types 1 to 6 are song, artist,
    ''' album, stars, date and time. Any other type leaves tdwrite empty and writes nothing.
    ''' </summary>
    Public Sub WriteLineByType(ByVal objStreamWriter As IO.StreamWriter, ByVal OutputType As Long, ByVal LineNo As Long, ByVal RandomNo As Long)
        Dim tdwrite As String
        Select Case OutputType
            Case 0
                tdwrite = "<td class=""nowtunes_no"">" & (list_count - LineNo + 1) & "</td>"
            Case 1
                ' iTunes Store mode builds jump(a,b,c). a and b are URL-encoded with "'" as "%27"
                ' and "+" as "%20"; "%" is re-encoded as "%2525" in a and as "%25" in b. c is
                ' JsEscape text. The artist is prefixed except for compilations.
                If AmazonNotUse Then
                    tdwrite = "<td class=""nowtunes_song""><a href=""javaScript:jump("
                    tdwrite = tdwrite & "'"
                    If list_compilation(LineNo) <> "1" Then
                        ' Example: "Rock 'n'" encodes to "Rock+'n'". Each "'" then becomes "%27",
                        ' each "%" becomes "%2525" (giving "%252527"), and "+" becomes "%20".
                        ' Doing the "+" step last keeps the added "%20" from being escaped again.
                        tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_artist(LineNo)), "'", "%27"), "%", "%2525"), "+", "%20") & "%20"
                    End If
                    tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_song(LineNo)), "'", "%27"), "%", "%2525"), "+", "%20") & "',"
                    tdwrite = tdwrite & "'"
                    If list_compilation(LineNo) <> "1" Then
                        tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_artist(LineNo)), "'", "%27"), "%", "%25"), "+", "%20") & "%20"
                    End If
                    tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_song(LineNo)), "'", "%27"), "%", "%25"), "+", "%20") & "',"
                    tdwrite = tdwrite & "'"
                    If list_compilation(LineNo) <> "1" Then
                        tdwrite = tdwrite & JsEscape(list_artist(LineNo)) & "%20"
                    End If
                    tdwrite = tdwrite & JsEscape(list_song(LineNo)) & "')"
                    tdwrite = tdwrite & """>" & HttpUtility.HtmlEncode(list_song(LineNo)) & "</a></td>"
                Else
                    ' In Amazon mode the song is plain text, HTML-encoded after "&" is replaced by
                    ' a space.
                    tdwrite = "<td class=""nowtunes_song"">" & HttpUtility.HtmlEncode(Replace(list_song(LineNo), "&", " ")) & "</td>"
                End If
            Case 2
                If AmazonNotUse Then
                    tdwrite = "<td class=""nowtunes_artist""><a href=""javaScript:jump("
                    tdwrite = tdwrite & "'" & Replace(Replace(Replace(HttpUtility.UrlEncode(list_artist(LineNo)), "'", "%27"), "%", "%2525"), "+", "%20") & "',"
                    tdwrite = tdwrite & "'" & Replace(Replace(Replace(HttpUtility.UrlEncode(list_artist(LineNo)), "'", "%27"), "%", "%25"), "+", "%20") & "',"
                    tdwrite = tdwrite & "'" & JsEscape(list_artist(LineNo)) & "')"
                    tdwrite = tdwrite & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                Else
                    ' The link uses the literal tag when AssociateID is empty or the row's random
                    ' number is 1, otherwise AmazonText. With CharCode 0 the keyword is
                    ' HTML-encoded raw text for a Shift_JIS page; with CharCode 1 it is
                    ' URL-encoded.
                    If AmazonText = "" Then
                        tdwrite = "<td class=""nowtunes_artist""><a href=""http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_TAG&mode="
                        If list_genre(LineNo) = "Classical" Then
                            tdwrite = tdwrite & "classical-jp"
                        Else
                            tdwrite = tdwrite & "music-jp"
                        End If
                        If list_CharCode = 0 Then
                            tdwrite = tdwrite & "&encoding-string-jp=日本語&keyword=" & HttpUtility.HtmlEncode(Replace(list_artist(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                        Else
                            tdwrite = tdwrite & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword=" & HttpUtility.UrlEncode(Replace(list_artist(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                        End If
                    ElseIf RandomNo < 2 Then
                        tdwrite = "<td class=""nowtunes_artist""><a href=""http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_TAG&mode="
                        If list_genre(LineNo) = "Classical" Then
                            tdwrite = tdwrite & "classical-jp"
                        Else
                            tdwrite = tdwrite & "music-jp"
                        End If
                        If list_CharCode = 0 Then
                            tdwrite = tdwrite & "&encoding-string-jp=日本語&keyword=" & HttpUtility.HtmlEncode(Replace(list_artist(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                        Else
                            tdwrite = tdwrite & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword=" & HttpUtility.UrlEncode(Replace(list_artist(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                        End If
                    Else
                        tdwrite = "<td class=""nowtunes_artist""><a href=""http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=" & AmazonText & "&mode="
                        If list_genre(LineNo) = "Classical" Then
                            tdwrite = tdwrite & "classical-jp"
                        Else
                            tdwrite = tdwrite & "music-jp"
                        End If
                        If list_CharCode = 0 Then
                            tdwrite = tdwrite & "&encoding-string-jp=日本語&keyword=" & HttpUtility.HtmlEncode(Replace(list_artist(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                        Else
                            tdwrite = tdwrite & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword=" & HttpUtility.UrlEncode(Replace(list_artist(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_artist(LineNo)) & "</a></td>"
                        End If
                    End If
                End If
            Case 3
                If AmazonNotUse Then
                    tdwrite = "<td class=""nowtunes_album""><a href=""javaScript:jump("
                    tdwrite = tdwrite & "'"
                    ' Album links search artist and album together, except for compilations, which
                    ' search the album alone.
                    If list_compilation(LineNo) <> "1" Then
                        tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_artist(LineNo)), "'", "%27"), "%", "%2525"), "+", "%20") & "%20"
                    End If
                    tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_album(LineNo)), "'", "%27"), "%", "%2525"), "+", "%20") & "',"
                    tdwrite = tdwrite & "'"
                    If list_compilation(LineNo) <> "1" Then
                        tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_artist(LineNo)), "'", "%27"), "%", "%25"), "+", "%20") & "%20"
                    End If
                    tdwrite = tdwrite & Replace(Replace(Replace(HttpUtility.UrlEncode(list_album(LineNo)), "'", "%27"), "%", "%25"), "+", "%20") & "',"
                    tdwrite = tdwrite & "'"
                    If list_compilation(LineNo) <> "1" Then
                        tdwrite = tdwrite & JsEscape(list_artist(LineNo)) & "%20"
                    End If
                    tdwrite = tdwrite & JsEscape(list_album(LineNo)) & "')"
                    tdwrite = tdwrite & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                Else
                    If AmazonText = "" Then
                        tdwrite = "<td class=""nowtunes_album""><a href=""http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_TAG&mode="
                        If list_genre(LineNo) = "Classical" Then
                            tdwrite = tdwrite & "classical-jp"
                        Else
                            tdwrite = tdwrite & "music-jp"
                        End If
                        If list_CharCode = 0 Then
                            tdwrite = tdwrite & "&encoding-string-jp=日本語&keyword="
                            If list_compilation(LineNo) <> "1" Then
                                tdwrite = tdwrite & HttpUtility.HtmlEncode(Replace(list_artist(LineNo), "&", " ")) & "%20"
                            End If
                            tdwrite = tdwrite & HttpUtility.HtmlEncode(Replace(list_album(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                        Else
                            tdwrite = tdwrite & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword="
                            If list_compilation(LineNo) <> "1" Then
                                tdwrite = tdwrite & HttpUtility.UrlEncode(Replace(list_artist(LineNo), "&", " ")) & "%20"
                            End If
                            tdwrite = tdwrite & HttpUtility.UrlEncode(Replace(list_album(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                        End If
                    ElseIf RandomNo < 2 Then
                        tdwrite = "<td class=""nowtunes_album""><a href=""http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=YOUR_ASSOCIATE_TAG&mode="
                        If list_genre(LineNo) = "Classical" Then
                            tdwrite = tdwrite & "classical-jp"
                        Else
                            tdwrite = tdwrite & "music-jp"
                        End If
                        If list_CharCode = 0 Then
                            tdwrite = tdwrite & "&encoding-string-jp=日本語&keyword="
                            If list_compilation(LineNo) <> "1" Then
                                tdwrite = tdwrite & HttpUtility.HtmlEncode(Replace(list_artist(LineNo), "&", " ")) & "%20"
                            End If
                            tdwrite = tdwrite & HttpUtility.HtmlEncode(Replace(list_album(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                        Else
                            tdwrite = tdwrite & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword="
                            If list_compilation(LineNo) <> "1" Then
                                tdwrite = tdwrite & HttpUtility.UrlEncode(Replace(list_artist(LineNo), "&", " ")) & "%20"
                            End If
                            tdwrite = tdwrite & HttpUtility.UrlEncode(Replace(list_album(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                        End If
                    Else
                        tdwrite = "<td class=""nowtunes_album""><a href=""http://www.amazon.co.jp/exec/obidos/external-search/249-6679250-2772366?tag=" & AmazonText & "&mode="
                        If list_genre(LineNo) = "Classical" Then
                            tdwrite = tdwrite & "classical-jp"
                        Else
                            tdwrite = tdwrite & "music-jp"
                        End If
                        If list_CharCode = 0 Then
                            tdwrite = tdwrite & "&encoding-string-jp=日本語&keyword="
                            If list_compilation(LineNo) <> "1" Then
                                tdwrite = tdwrite & HttpUtility.HtmlEncode(Replace(list_artist(LineNo), "&", " ")) & "%20"
                            End If
                            tdwrite = tdwrite & HttpUtility.HtmlEncode(Replace(list_album(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                        Else
                            tdwrite = tdwrite & "&encoding-utf-8=" & HttpUtility.UrlEncode("日本語") & "&keyword="
                            If list_compilation(LineNo) <> "1" Then
                                tdwrite = tdwrite & HttpUtility.UrlEncode(Replace(list_artist(LineNo), "&", " ")) & "%20"
                            End If
                            tdwrite = tdwrite & HttpUtility.UrlEncode(Replace(list_album(LineNo), "&", " ")) & """>" & HttpUtility.HtmlEncode(list_album(LineNo)) & "</a></td>"
                        End If
                    End If
                End If
            Case 4
                tdwrite = "<td class=""nowtunes_myrate"">" & list_myrate(LineNo) & "</td>"
            Case 5
                tdwrite = "<td class=""nowtunes_date"">" & list_date(LineNo) & "</td>"
            Case 6
                tdwrite = "<td class=""nowtunes_time"">" & list_time(LineNo) & "</td>"
        End Select
        ' Comparing Nothing with "" is True in Visual Basic, so an unmatched OutputType writes no
        ' line.
        If tdwrite <> "" Then
            objStreamWriter.WriteLine(tdwrite)
        End If
    End Sub

    'JavaScript の文字列リテラルに埋め込むための文字列を返す
    Private Shared Function JsEscape(ByVal srcstr As String) As String
        If srcstr Is Nothing Then
            Return ""
        End If
        Dim sb As New System.Text.StringBuilder(srcstr.Length)
        For Each c As Char In srcstr
            Select Case c
                Case "\"c, "'"c, """"c, "<"c, ">"c, "&"c, "%"c, ChrW(&H2028), ChrW(&H2029)
                    sb.Append("\u").Append(AscW(c).ToString("x4"))
                Case Else
                    If AscW(c) < &H20 Then
                        sb.Append("\u").Append(AscW(c).ToString("x4"))
                    Else
                        sb.Append(c)
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Startup. It starts Timer2 for play-state polling and restores the window geometry, using 0,
    ''' 0, 240 and 200 for non-numeric values. It then loads the played list, reads every setting,
    ''' draws the empty base image, and writes the stored FTP password back through EncodePassword
    ''' when that changes it.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim iniresult0, iniresult1, iniresult2, iniresult3 As String
        Dim li0, li1, liw, lih As Long
        WaitCount = 0
        Timer2.Interval = 1000
        Timer2.Enabled = Not Timer2.Enabled

        iniresult0 = GetINIValue("Window", "MainPosX", "0", GetAppPath() & "NowTunes.ini")
        iniresult1 = GetINIValue("Window", "MainPosY", "0", GetAppPath() & "NowTunes.ini")
        iniresult2 = GetINIValue("Window", "MainPosW", "240", GetAppPath() & "NowTunes.ini")
        iniresult3 = GetINIValue("Window", "MainPosH", "200", GetAppPath() & "NowTunes.ini")

        If IsNumeric(iniresult1) Then
            li1 = CLng(iniresult1)
            Me.Top = li1
        Else
            Me.Top = 0
        End If
        If IsNumeric(iniresult0) Then
            li0 = CLng(iniresult0)
            Me.Left = li0
        Else
            Me.Left = 0
        End If
        If IsNumeric(iniresult2) Then
            liw = CLng(iniresult2)
            Me.Width = liw
        Else
            Me.Width = 240
        End If
        If IsNumeric(iniresult3) Then
            lih = CLng(iniresult3)
            Me.Height = lih
        Else
            Me.Height = 200
        End If

        Dim maxstr0 As String
        ' Reset before LoadListData so the list starts empty if NPlist.dat is missing.
        list_count = 0
        firstupflg = False
        LoadListData("NPlist.dat")
        iTunesLink = False
        ServerText = GetINIValue("FTP", "Server", "", GetAppPath() & "NowTunes.ini")
        UserText = GetINIValue("FTP", "UserName", "", GetAppPath() & "NowTunes.ini")
        PassText = GetINIValue("FTP", "Password", "", GetAppPath() & "NowTunes.ini")
        PassText = DecodePassword(PassText, "__NowTunes")
        PathText = GetINIValue("FTP", "Path", "", GetAppPath() & "NowTunes.ini")
        HtmlNameText = GetINIValue("FTP", "HtmlName", "", GetAppPath() & "NowTunes.ini")
        PngNameText = GetINIValue("FTP", "PNGName", "", GetAppPath() & "NowTunes.ini")
        PlaylistNameText = GetINIValue("FTP", "PlaylistName", "", GetAppPath() & "NowTunes.ini")
        maxstr0 = GetINIValue("FTP", "PlaylistMax", "100", GetAppPath() & "NowTunes.ini")
        PlayListMax = CLng(maxstr0)
        If PlayListMax < 1 Or PlayListMax > 100 Then
            PlayListMax = 100
        End If
        Dim usestr As String
        usestr = GetINIValue("FTP", "FTPUse", "1", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            FTPUploadUse = True
        Else
            FTPUploadUse = False
        End If
        usestr = GetINIValue("FTP", "NonUploadUse", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            NonUploadUse = -1
        Else
            NonUploadUse = 0
        End If
        Dim maxvar As Long
        usestr = GetINIValue("FTP", "NonUploadRate", "0", GetAppPath() & "NowTunes.ini")
        maxvar = CLng(usestr)
        If maxvar < 0 Or maxvar > 5 Then
            maxvar = 0
        End If
        NonUploadRateVal = maxvar
        usestr = GetINIValue("PlayList", "CharCode", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            list_CharCode = 1
        Else
            list_CharCode = 0
        End If
        AmazonText = GetINIValue("Amazon", "AssociateID", "YOUR_ASSOCIATE_TAG", GetAppPath() & "NowTunes.ini")
        usestr = GetINIValue("Amazon", "NotUse", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            AmazonNotUse = True
        Else
            AmazonNotUse = False
        End If
        usestr = GetINIValue("FTP", "UploadWaitUse", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            UploadWaitUse = True
        Else
            UploadWaitUse = False
        End If
        usestr = GetINIValue("FTP", "UploadWaitTime", "0", GetAppPath() & "NowTunes.ini")
        maxvar = CLng(usestr)
        If maxvar < 0 Or maxvar > 60 Then
            maxvar = 0
        End If
        UploadWaitTime = maxvar
        DrawPngPicture("", "", "", "", False, 0)
        TemporaryDisp = True
        usestr = GetINIValue("Amazon", "ArtWorkGet", "1", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            ArtWorkGet = True
        Else
            ArtWorkGet = False
        End If
        usestr = GetINIValue("Amazon", "ArtWorkSave", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "1" Then
            ArtWorkSave = True
        Else
            ArtWorkSave = False
        End If
        usestr = GetINIValue("PNG", "ArtworkReplace", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "0" Then
            ArtworkReplace = False
            ArtworkReplaceFName = ""
        Else
            ArtworkReplace = True
            ArtworkReplaceFName = GetINIValue("PNG", "ReplaceFName", GetAppPath() & "noimage.png", GetAppPath() & "NowTunes.ini")
        End If
        usestr = GetINIValue("FTP", "ActiveMode", "0", GetAppPath() & "NowTunes.ini")
        If usestr = "0" Then
            FTPActiveMode = False
        Else
            FTPActiveMode = True
        End If
        '暗号処理
        Dim bfrdec As String
        Dim aftdec As String
        ' Reads the stored value again rather than using PassText, which already holds the decoded
        ' form; the value is written back only when EncodePassword returns something different.
        bfrdec = GetINIValue("FTP", "Password", "", GetAppPath() & "NowTunes.ini")
        aftdec = EncodePassword(bfrdec, "__NowTunes")
        If bfrdec <> aftdec Then
            SetINIValue("FTP", "Password", aftdec, GetAppPath() & "NowTunes.ini")
        End If
    End Sub

    ''' <summary>
    ''' Play/pause. The button state is read before PlayPause, so a play state (player idle) means
    ''' playback is starting and the icon switches to stop; any other state means it is stopping.
    ''' Creating the COM object here lets the controls work without the link, and Timer2 then keeps
    ''' the icon in step.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error GoTo PlayErr
        If iTunesApp Is Nothing Then
            iTunesApp = New iTunesLib.iTunesApp
        End If
        Dim prevEnabled, nextEnabled As Boolean
        Dim playState As Long
        iTunesApp.GetPlayerButtonsState(prevEnabled, playState, nextEnabled)
        iTunesApp.PlayPause()
        If playState = ITPlayButtonState.ITPlayButtonStatePlayDisabled Or playState = ITPlayButtonState.ITPlayButtonStatePlayEnabled Then
            Button3.ImageIndex = 1
            MenuItem5.Text = "停止"
        Else
            Button3.ImageIndex = 0
            MenuItem5.Text = "再生"
        End If
        Exit Sub
PlayErr:
    End Sub

    ''' <summary>
    ''' Next track; any COM error is ignored.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        On Error GoTo PlayErr
        If iTunesApp Is Nothing Then
            iTunesApp = New iTunesLib.iTunesApp
        End If
        iTunesApp.NextTrack()
        Exit Sub
PlayErr:
    End Sub

    ''' <summary>
    ''' Previous track; any COM error is ignored.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        On Error GoTo PlayErr
        If iTunesApp Is Nothing Then
            iTunesApp = New iTunesLib.iTunesApp
        End If
        iTunesApp.BackTrack()
        Exit Sub
PlayErr:
    End Sub

    ''' <summary>
    ''' Runs every second once iTunesApp exists and mirrors the player state on Button3 and
    ''' MenuItem5. A play button state means idle and shows the play icon; any other state shows the
    ''' stop icon. Errors are ignored.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        '開始からの終了停止処理可。player状態取得処理可
        On Error GoTo TickErr
        If iTunesApp Is Nothing Then
            Exit Sub
        End If
        Dim prevEnabled, nextEnabled As Boolean
        Dim playState As Long
        iTunesApp.GetPlayerButtonsState(prevEnabled, playState, nextEnabled)
        If playState = ITPlayButtonState.ITPlayButtonStatePlayDisabled Or playState = ITPlayButtonState.ITPlayButtonStatePlayEnabled Then
            Button3.ImageIndex = 0
            MenuItem5.Text = "再生"
        Else
            Button3.ImageIndex = 1
            MenuItem5.Text = "停止"
        End If
        Exit Sub
TickErr:
    End Sub

    ''' <summary>
    ''' Shows the context menu on the picture only when a processed track is displayed and no Timer1
    ''' pass is running; the first item's caption follows AmazonNotUse.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        If reentryflg = True Then
            Exit Sub
        End If
        If TemporaryDisp = True Then
            Exit Sub
        End If
        If AmazonNotUse Then
            MenuItem1.Text = "iTMSで開く"
        Else
            MenuItem1.Text = "Amazonで開く"
        End If
        ContextMenu1.Show(CType(sender, System.Windows.Forms.Control), New System.Drawing.Point(e.X, e.Y))
    End Sub

    ''' <summary>
    ''' Opens the local album page. The name is reread from NowTunes.ini, and an empty name does
    ''' nothing.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        If reentryflg = True Then
            Exit Sub
        End If
        If TemporaryDisp = True Then
            Exit Sub
        End If
        HtmlNameText = GetINIValue("FTP", "HtmlName", "", GetAppPath() & "NowTunes.ini")
        If HtmlNameText <> "" Then
            Process.Start(BrowserStart(GetAppPath() & HtmlNameText))
        End If
    End Sub

    ''' <summary>
    ''' Opens the local playlist page, under the same guards as MenuItem1_Click.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        If reentryflg = True Then
            Exit Sub
        End If
        If TemporaryDisp = True Then
            Exit Sub
        End If
        PlaylistNameText = GetINIValue("FTP", "PlaylistName", "", GetAppPath() & "NowTunes.ini")
        If PlaylistNameText <> "" Then
            Process.Start(BrowserStart(GetAppPath() & PlaylistNameText))
        End If
    End Sub

    ''' <summary>
    ''' Minimizing hides the window and shows the tray icon; Timer1_Tick then keeps the tray tooltip
    ''' on the current track.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            NotifyIcon1.Icon = Me.Icon
            NotifyIcon1.Text = "NowTunes"
            NotifyIcon1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the window from the tray; the tray icon is hidden only when the window was actually
    ''' minimized.
    ''' </summary>
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Visible = True
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
            Me.Activate()
            NotifyIcon1.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Same restore as a double-click on the tray icon.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Me.Visible = True
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
            Me.Activate()
            NotifyIcon1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The tray icon is hidden before exit so it does not remain in the notification area.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        NotifyIcon1.Visible = False
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Tray menu copy of Button4_Click.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        On Error GoTo PlayErr
        If iTunesApp Is Nothing Then
            iTunesApp = New iTunesLib.iTunesApp
        End If
        iTunesApp.BackTrack()
        Exit Sub
PlayErr:
    End Sub

    ''' <summary>
    ''' Tray menu copy of Button3_Click.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        On Error GoTo PlayErr
        If iTunesApp Is Nothing Then
            iTunesApp = New iTunesLib.iTunesApp
        End If
        Dim prevEnabled, nextEnabled As Boolean
        Dim playState As Long
        iTunesApp.GetPlayerButtonsState(prevEnabled, playState, nextEnabled)
        iTunesApp.PlayPause()
        If playState = ITPlayButtonState.ITPlayButtonStatePlayDisabled Or playState = ITPlayButtonState.ITPlayButtonStatePlayEnabled Then
            Button3.ImageIndex = 1
            MenuItem5.Text = "停止"
        Else
            Button3.ImageIndex = 0
            MenuItem5.Text = "再生"
        End If
        Exit Sub
PlayErr:
    End Sub

    ''' <summary>
    ''' Tray menu copy of Button5_Click.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        On Error GoTo PlayErr
        If iTunesApp Is Nothing Then
            iTunesApp = New iTunesLib.iTunesApp
        End If
        iTunesApp.NextTrack()
        Exit Sub
PlayErr:
    End Sub

    ''' <summary>
    ''' Tray menu copy of Button1_Click, toggling the iTunes link.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        On Error GoTo ButtonErr
        If iTunesLink = False Then
            iTunesApp = New iTunesLib.iTunesApp
            iTunesApp.Play()
            Timer1.Interval = 5000
            Timer1.Enabled = Not Timer1.Enabled
            Button1.Text = "iTunes連携停止"
            MenuItem8.Text = "連携停止"
            MenuItem5.Text = "再生／停止"
            iTunesLink = True
            Exit Sub
        End If
        WaitCount = 0
        If FtpClient IsNot Nothing Then
            FtpClient = Nothing
        End If
        nowalbum = ""
        nowsinger = ""
        nowsong = ""
        waitalbum = ""
        waitsinger = ""
        waitsong = ""
        Timer1.Enabled = False
        iTunesApp = Nothing
        Button1.Text = "iTunes連携開始"
        MenuItem8.Text = "連携開始"
        StatusLabel.Text = ""
        DrawPngPicture("", "", "", "", False, 0)
        TemporaryDisp = True
        iTunesLink = False
        Exit Sub
ButtonErr:
        Timer1.Enabled = False
        iTunesApp = Nothing
        Button1.Text = "iTunes連携開始"
        MenuItem8.Text = "連携開始"
        StatusLabel.Text = ""
        DrawPngPicture("", "", "", "", False, 0)
        TemporaryDisp = True
        iTunesLink = False
    End Sub

    ''' <summary>
    ''' Posts "NowTunes : album / artist" for the processed track. Nothing happens without an album
    ''' or a configured user. The same album and artist are posted only once, because they are
    ''' remembered only after a successful post.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim twituser As String
        Dim twitstatus, twitpass As String
        twituser = GetINIValue("Twitter", "User", "", GetAppPath() & "NowTunes.ini")
        twitpass = GetINIValue("Twitter", "Password", "", GetAppPath() & "NowTunes.ini")
        twitpass = DecodePassword(twitpass, "__NowTunes")
        If nowalbum <> "" And twituser <> "" Then
            twitstatus = "NowTunes : " & nowalbum & " / " & nowsinger
            If nowalbum <> twitalbum Or nowsinger <> twitsinger Then
                If TwitPost(twitstatus, twituser, twitpass) <> 0 Then
                    MsgBox("Twitterへの送信に失敗しました。")
                Else
                    MsgBox("Twitterへ投稿しました。")
                    twitalbum = nowalbum
                    twitsinger = nowsinger
                End If
            Else
                MsgBox("このアルバムはTwitterへ投稿済です。")
            End If
        End If
    End Sub

    '戻り値 0 成功
    '      -1 失敗
    Function TwitPost(ByVal status As String, ByVal userId As String, ByVal password As String) As Long

        ' Sends the status as a form POST with basic credentials. Returns 0 on success, or -1 when
        ' sending or reading the response throws. EscapeUriString percent-encodes non-ASCII
        ' characters, so the body fits in ASCII bytes.
        Dim url As String = "http://twitter.com/statuses/update.xml"
        Dim postString As String = "status=" & System.Uri.EscapeUriString(status)
        'ASCII文字列をbyte型配列に変換
        Dim byteArray As Byte() = System.Text.Encoding.ASCII.GetBytes(postString)

        Dim webReq As System.Net.HttpWebRequest = CType( _
            System.Net.WebRequest.Create(url), System.Net.HttpWebRequest)

        webReq.Method = "POST"
        webReq.ContentType = "application/x-www-form-urlencoded"
        webReq.ContentLength = byteArray.Length

        '認証
        webReq.Credentials = New System.Net.NetworkCredential(userId, password)

        'Expect100Continueプロパティをfalseに設定してHTTP 100 Continueを使用しないようにする
        webReq.ServicePoint.Expect100Continue = False

        Dim st As System.IO.Stream = Nothing
        Dim response As System.Net.HttpWebResponse = Nothing
        Try
            'データをPOST送信するためのStreamを取得
            Dim newStream As System.IO.Stream = webReq.GetRequestStream()
            'データを書き込む
            newStream.Write(byteArray, 0, byteArray.Length)
            'Streamを閉じる
            newStream.Close()

            ' GetResponse throws a WebException for error status codes, which the Catch turns into
            ' -1.
            response = CType(webReq.GetResponse(), System.Net.HttpWebResponse)
            st = response.GetResponseStream()
        Catch ex As System.Exception
            Return (-1)
        End Try
        '閉じる
        response.Close()
        response = Nothing
        Return (0)
    End Function

End Class
