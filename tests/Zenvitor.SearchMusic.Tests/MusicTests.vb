' Tests Music's static search, playable-entry and image functions against the server fixture and
' the video helper. Search subscribes to Music's three static events and calls Music.Start. It
' waits for the first onCompleted, then collects for one more second, so late tracks or a second
' completion also land in the Raised record. Only then are the handlers removed. Tests check the
' tracks, the Boolean passed to each onCompleted, and the errors.
Imports Zenvitor.SearchMusic

''' <summary>
''' The jobs of part 009 and the rules by which it reads the answers of the music information service
''' and the video helper, against the stand-ins (stubs/server/services/music.py, stubs/server/yt-dlp).
''' </summary>
<Collection("stub server")>
Public Class MusicTests

    ''' <summary>What one search raised until its first onCompleted, and for a second after it.</summary>
    Private Class Raised
        Public ReadOnly Tracks As New List(Of TrackItem)
        ''' <summary>
        ''' The value passed to each onCompleted; in these tests it is True when another page can be
        ''' loaded.
        ''' </summary>
        Public ReadOnly Completions As New List(Of Boolean)
        Public ReadOnly Errors As New List(Of String)
    End Class

    Public Sub New(server As StandInServer)
        Zenvitor.CommUtilities.Config.AppName = "Zenvitor.SearchMusic.Tests"
        Zenvitor.MusicDownloader.Config.VideoHelperFile = Path.Combine(StandInServer.Folder, "yt-dlp")
    End Sub

    Private Function Search(keyword As String, type As enumSearchMusicType, Optional loadMore As Boolean = False) As Raised
        Dim r As New Raised()
        Dim completed As New Threading.ManualResetEventSlim()
        Dim onTracks As Music.onFoundTracksEventHandler = Sub(tracks)
                                                              ' Locked so the event thread's writes don't
                                                              ' interleave with the test reading the lists.
                                                              SyncLock r
                                                                  r.Tracks.AddRange(tracks)
                                                              End SyncLock
                                                          End Sub
        Dim onCompleted As Music.onCompletedEventHandler = Sub(more)
                                                               SyncLock r
                                                                   r.Completions.Add(more)
                                                               End SyncLock
                                                               completed.Set()
                                                           End Sub
        Dim onError As Music.onErrorEventHandler = Sub(message) r.Errors.Add(message)
        AddHandler Music.onFoundTracks, onTracks
        AddHandler Music.onCompleted, onCompleted
        AddHandler Music.onError, onError
        Try
            Music.Start(keyword, type, loadMore)
            Assert.True(completed.Wait(30000), "the search did not complete")
            ' The extra second lets a duplicate completion or late tracks show up, so checks such
            ' as {False} would catch them.
            Threading.Thread.Sleep(1000)
        Finally
            ' The events are static, so leftover handlers would feed later searches' records.
            RemoveHandler Music.onFoundTracks, onTracks
            RemoveHandler Music.onCompleted, onCompleted
            RemoveHandler Music.onError, onError
        End Try
        Return r
    End Function

    <Fact>
    Public Sub SearchListsTheCatalogueTracks()
        Dim r = Search("night", enumSearchMusicType.Track)

        ' Sorted before comparing, so the order in which tracks arrive is not tested.
        Assert.Equal({"Night Drive", "Night Sweep"}, r.Tracks.Select(Function(t) t.TrackName).OrderBy(Function(n) n))
        Assert.Equal({False}, r.Completions)
        Assert.Empty(r.Errors)
    End Sub

    <Fact>
    Public Sub LoadMoreGivesTheNextPage()
        Dim first = Search("the", enumSearchMusicType.Track)
        ' loadMore continues the previous search for the same keyword: 10 tracks with True, then 2
        ' with False, 12 distinct ids in all.
        Dim more = Search("the", enumSearchMusicType.Track, True)

        Assert.Equal(10, first.Tracks.Count)
        Assert.Equal({True}, first.Completions)
        Assert.Equal(2, more.Tracks.Count)
        Assert.Equal({False}, more.Completions)
        Assert.Equal(12, first.Tracks.Concat(more.Tracks).Select(Function(t) t.TrackID).Distinct().Count())
    End Sub

    <Fact>
    Public Sub SearchWithoutMatchCompletesWithNoResults()
        ' Both search types must complete once with no tracks.
        For Each type In {enumSearchMusicType.Track, enumSearchMusicType.Artist}
            Dim r = Search("zzzz", type)

            Assert.Empty(r.Tracks)
            Assert.Equal({False}, r.Completions)
        Next
    End Sub

    <Fact>
    Public Sub ArtistSearchListsTheArtistsTopTracks()
        Dim r = Search("the saws", enumSearchMusicType.Artist)

        Assert.Equal({"Blue Ramp", "Night Sweep", "Slow Chirp"}, r.Tracks.Select(Function(t) t.TrackName).OrderBy(Function(n) n))
        Assert.Equal({False}, r.Completions)
        Dim track = r.Tracks.Single(Function(t) t.TrackName = "Slow Chirp")
        Assert.Equal("http://ws.audioscrobbler.com/music/The+Saws/_/Slow+Chirp", track.URL)
        Assert.Equal(28000, track.PlayCount)
        Assert.Contains("/serve/64s/", track.ImageUrl)
    End Sub

    <Fact>
    Public Sub PlayableEntryIsTheStandInVideo()
        ' Artist, track and duration in seconds; 163 seconds belongs to t03.
        Dim entry = Music.GetPlayableEntry("The Sines", "Phase Lock", 163)

        Assert.Equal("http://video.example/watch?v=t03", entry.Url)
        Using client As New WebClient()
            ' The playback address must appear in the page's text and serve data starting with an
            ' ID3 header.
            Assert.Contains(entry.PlaybackUrl, client.DownloadString(entry.Url))
            Assert.Equal("ID3", Text.Encoding.ASCII.GetString(client.DownloadData(entry.PlaybackUrl), 0, 3))
        End Using
    End Sub

    <Fact>
    Public Sub TrackDetailsComeFromSearchAndInfo()
        Dim track = Search("odd harmonics", enumSearchMusicType.Track).Tracks.Single()

        Assert.Equal("t05", track.TrackID)
        Assert.Equal(8000, track.Listeners)
        Assert.Contains("/serve/64s/", track.ImageUrl)
        Assert.Equal(198, track.Duration)
        Assert.Equal("Duty Cycle", track.AlbumName)
        Assert.Equal("http://ws.audioscrobbler.com/music/The+Squares", track.ArtistUrl)
    End Sub

    <Fact>
    Public Sub EmptyKeywordRaisesAnError()
        Dim message As String = Nothing
        Dim onError As Music.onErrorEventHandler = Sub(m) message = m
        AddHandler Music.onError, onError
        ' The message is read straight after Start, so the error must be raised before Start
        ' returns.
        Music.Start("")
        RemoveHandler Music.onError, onError

        Assert.Equal("Keyword is null", message)
    End Sub

    <Fact>
    Public Sub EntryTakesTheHelpersFieldsAndIsCachedByArtistTrackAndDuration()
        Dim entry = Music.GetPlayableEntry("The Saws", "Blue Ramp", 254)

        Assert.Equal("t07", entry.VideoID)
        Assert.Equal("The Saws - Blue Ramp", entry.Title)
        Assert.Equal(254, entry.Duration)
        Assert.Equal("https://i.ytimg.com/vi/t07/default.jpg", entry.Thumbnail)
        ' Same artist, track and duration return the very object cached by the first call.
        Assert.Same(entry, Music.GetPlayableEntry("The Saws", "Blue Ramp", 254))
    End Sub

    <Fact>
    Public Sub KnownPageUrlIsUsedWithoutSearching()
        ' With YouTubePageUrl already set, the entry uses that page and its PlaybackUrl stays
        ' empty.
        Dim entry = Music.GetPlayableEntry(New TrackItem With {.TrackName = "Nothing Like It", .YouTubePageUrl = "http://video.example/watch?v=t01"})

        Assert.Equal("http://video.example/watch?v=t01", entry.Url)
        Assert.Equal("", entry.PlaybackUrl)
    End Sub

    <Fact>
    Public Sub ImageIsDownloadedElseTheDefault()
        Using image = CType(Music.GetImage("http://ws.audioscrobbler.com/serve/64s/cover.png"), Drawing.Bitmap)
            ' A downloaded image has an opaque first pixel; an empty address gives the default
            ' image, whose first pixel is fully transparent.
            Assert.Equal(255, image.GetPixel(0, 0).A)
        End Using
        Using image = CType(Music.GetImage(""), Drawing.Bitmap)
            Assert.Equal(0, image.GetPixel(0, 0).A)
        End Using
    End Sub
End Class
