' iTunesLib: a plain stand-in for the player's COM type library. The player is a host program that
' does not run here, so this assembly takes its place with only the members NowTunes calls.
' One player is shared by every New iTunesApp. It plays through the track list in the file named
' by the environment variable ITUNES_TRACKS (read again when the variable names another file), one
' track a line, the fields separated by tabs:
'   kind  name  artist  album  genre  rating (0-100)  compilation (0/1)  artwork file or "none"
' kind is File, URL, Device, SharedLibrary or Unknown; an artwork path is relative to the list file.
Imports System.Collections.Generic
Imports System.IO

Namespace iTunesLib

    Public Enum ITTrackKind
        ITTrackKindUnknown
        ITTrackKindFile
        ITTrackKindURL
        ITTrackKindDevice
        ITTrackKindSharedLibrary
    End Enum

    Public Enum ITArtworkFormat
        ITArtworkFormatUnknown
        ITArtworkFormatJPEG
        ITArtworkFormatPNG
        ITArtworkFormatBMP
    End Enum

    Public Enum ITPlayButtonState
        ITPlayButtonStatePlayDisabled
        ITPlayButtonStatePlayEnabled
        ITPlayButtonStatePauseEnabled
    End Enum

    Public Class iTunesApp
        Private Shared listFile As String
        Private Shared tracks As New List(Of IITTrack)
        Private Shared index As Integer
        Private Shared playing As Boolean

        Public Sub New()
            Dim file As String = Environment.GetEnvironmentVariable("ITUNES_TRACKS")
            If file = listFile Then Return
            listFile = file
            tracks = New List(Of IITTrack)
            index = 0
            playing = False
            If file = "" OrElse Not IO.File.Exists(file) Then Return
            For Each line As String In IO.File.ReadAllLines(file)
                Dim f() As String = line.Split(ControlChars.Tab)
                If f.Length < 8 Then Continue For
                Dim track As New IITTrack(CType([Enum].Parse(GetType(ITTrackKind), "ITTrackKind" & f(0)), ITTrackKind), f(1), f(2), f(3), f(4), CInt(f(5)), f(6) = "1")
                If f(7) <> "none" Then track.AddArtworkFromFile(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(file)), f(7)))
                tracks.Add(track)
            Next
        End Sub

        Public Sub Play()
            playing = True
        End Sub

        Public Sub PlayPause()
            playing = Not playing
        End Sub

        Public Sub NextTrack()
            If index < tracks.Count - 1 Then index += 1
        End Sub

        Public Sub BackTrack()
            If index > 0 Then index -= 1
        End Sub

        Public ReadOnly Property CurrentTrack() As IITTrack
            Get
                If tracks.Count = 0 Then Return Nothing
                Return tracks(index)
            End Get
        End Property

        Public Sub GetPlayerButtonsState(ByRef previousEnabled As Boolean, ByRef playPauseStopState As ITPlayButtonState, ByRef nextEnabled As Boolean)
            previousEnabled = index > 0
            nextEnabled = index < tracks.Count - 1
            If playing Then
                playPauseStopState = ITPlayButtonState.ITPlayButtonStatePauseEnabled
            ElseIf tracks.Count = 0 Then
                playPauseStopState = ITPlayButtonState.ITPlayButtonStatePlayDisabled
            Else
                playPauseStopState = ITPlayButtonState.ITPlayButtonStatePlayEnabled
            End If
        End Sub
    End Class

    Public Class IITTrack
        Public ReadOnly Kind As ITTrackKind
        Public ReadOnly Name, Artist, Album, Genre As String
        Public ReadOnly Rating As Integer
        Public ReadOnly Compilation As Boolean
        Public ReadOnly Artwork As New IITArtworkCollection

        Public Sub New(ByVal kind As ITTrackKind, ByVal name As String, ByVal artist As String, ByVal album As String, ByVal genre As String, ByVal rating As Integer, ByVal compilation As Boolean)
            Me.Kind = kind
            Me.Name = name
            Me.Artist = artist
            Me.Album = album
            Me.Genre = genre
            Me.Rating = rating
            Me.Compilation = compilation
        End Sub

        Public Function AddArtworkFromFile(ByVal file As String) As IITArtwork
            Dim art As New IITArtwork(IO.File.ReadAllBytes(file), Path.GetExtension(file).ToLowerInvariant())
            Artwork.Items.Add(art)
            Return art
        End Function
    End Class

    Public Class IITArtworkCollection
        Friend ReadOnly Items As New List(Of IITArtwork)

        Public ReadOnly Property Count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ' The collection counts from 1.
        Public ReadOnly Property Item(ByVal index As Integer) As IITArtwork
            Get
                Return Items(index - 1)
            End Get
        End Property
    End Class

    Public Class IITArtwork
        Private ReadOnly data() As Byte
        Public ReadOnly Format As ITArtworkFormat

        Friend Sub New(ByVal data() As Byte, ByVal extension As String)
            Me.data = data
            Select Case extension
                Case ".jpg", ".jpeg"
                    Format = ITArtworkFormat.ITArtworkFormatJPEG
                Case ".png"
                    Format = ITArtworkFormat.ITArtworkFormatPNG
                Case ".bmp"
                    Format = ITArtworkFormat.ITArtworkFormatBMP
            End Select
        End Sub

        Public Sub SaveArtworkToFile(ByVal file As String)
            IO.File.WriteAllBytes(file, data)
        End Sub
    End Class

End Namespace
