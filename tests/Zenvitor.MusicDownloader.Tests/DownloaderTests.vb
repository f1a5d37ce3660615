' Drives Downloader and DownloadTask against the shared server fixture's video site. The
' constructor points the app name, video helper, proxy variable and output folder at the test
' setup. Run subscribes to one downloader's state event, starts it and blocks until Completed or
' Error, then returns its State. Download tests then check the output file's duration and tags,
' the temp file and Logs. Queue tests write DownloadTaskInfo records to their own cache file with
' SaveTask and read them back with LoadTask.
Imports Zenvitor.MusicDownloader

''' <summary>
''' The jobs of part 006: a page of the stand-in video site (stubs/server/services/video.py) downloaded
''' through the video helper and converted to MP3, fetched again when the connection drops midway, the
''' failed state of an address that gives nothing, the saved download queue and the list of supported sites.
''' </summary>
<Collection("stub server")>
Public Class DownloaderTests

    ''' <summary>
    ''' A video id is appended to form a page address, e.g. Site &amp; "t01"; extra query parts such
    ''' as "&amp;cut=1" ride along.
    ''' </summary>
    Private Const Site As String = "http://video.example/watch?v="
    ''' <summary>
    ''' Named by process id, so only tests in this run share it.
    ''' </summary>
    Private ReadOnly m_folder As String = Path.Combine(Path.GetTempPath(), "zenvitor-006-tests-" & Process.GetCurrentProcess().Id)

    Public Sub New(server As StandInServer)
        Zenvitor.CommUtilities.Config.AppName = "Zenvitor.MusicDownloader.Tests"
        ' xUnit builds a new instance per test, so this reset undoes the wrapper script one test
        ' installs.
        Config.VideoHelperFile = Path.Combine(StandInServer.Folder, "yt-dlp")
        ' The helper is a child process: it reaches the stand-in through the proxy variable.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & server.Port)
        ' Downloader's settings are static, so they hold for every downloader made afterwards.
        Downloader.OutputFolder = m_folder
        Downloader.PlaySoundWhenDownloadCompleted = False
    End Sub

    ''' <summary>Starts the download and waits until it has completed or failed.</summary>
    Private Shared Function Run(d As Downloader) As enumDownloadState
        Dim ended As New Threading.ManualResetEventSlim()
        AddHandler d.onDownloadStateChanged, Sub(s, e)
                                                 ' Only the completed and error states end the wait.
                                                 If e.State = enumDownloadState.STATE_COMPLETED OrElse e.State = enumDownloadState.STATE_ERROR Then ended.Set()
                                             End Sub
        d.StartDownload()
        ' On a 60-second timeout, the downloader's Logs become the failure message.
        Assert.True(ended.Wait(60000), d.Logs)
        ' Returns State read after the wait, not the state carried by the event.
        Return d.State
    End Function

    <Fact>
    Public Sub AVideoPageBecomesAnMp3OfItsLengthWithTags()
        Dim file = Path.Combine(m_folder, "Morning Sine.mp3")
        Dim d As New Downloader(Site & "t01", "Morning Sine", "The Sines", "Pure Tones", "", file)

        Assert.Equal(enumDownloadState.STATE_COMPLETED, Run(d))
        ' The tag is written just after the completed state is raised.
        Dim until = DateTime.Now.AddSeconds(10)
        ' Polls up to 10 seconds for the tag line in Logs before reading the tag.
        Do Until d.Logs.Contains("Write ID3 Tag") OrElse DateTime.Now > until
            Threading.Thread.Sleep(50)
        Loop

        Assert.Equal(file, d.OutputFile)
        ' The temp file must be gone once the output is in place.
        Assert.False(IO.File.Exists(d.TempFile))
        ' 184 seconds is the length of track t01.
        Assert.Equal(184, Zenvitor.AudioConverter.MediaInfo.GetInfo(file).Duration)
        Assert.Equal("The Sines", Zenvitor.Utils.ID3.Tag.GetTag(file, False).Performer)
    End Sub

    <Fact>
    Public Sub AWarningOfTheHelperAfterItsVideoInfoStillDownloads()
        ' The helper as a script that writes a warning line to its error output once its JSON is out.
        Directory.CreateDirectory(m_folder)
        Dim helper = Path.Combine(m_folder, "warning-helper")
        ' The script runs the real helper with all its arguments, keeps its exit status, writes a
        ' warning to stderr only after the helper has finished, and exits with that status; the
        ' download must not count the warning as a failure.
        IO.File.WriteAllText(helper, "#!/bin/sh" & vbLf & """" & Config.VideoHelperFile & """ ""$@""" & vbLf &
                             "status=$?" & vbLf & "echo 'WARNING: falling back on the generic extractor' >&2" & vbLf & "exit $status" & vbLf)
        ' WaitForExit ensures the script is executable before the downloader starts it.
        Process.Start("chmod", "+x """ & helper & """").WaitForExit()
        Config.VideoHelperFile = helper
        Dim d As New Downloader(Site & "t02", Path.Combine(m_folder, "warned.mp3"))

        Assert.Equal(enumDownloadState.STATE_COMPLETED, Run(d))
    End Sub

    <Fact>
    Public Sub AConnectionLostMidwayIsFetchedAgainAndConvertedWhole()
        ' The stand-in site drops the first connection after half of the media (cut=1).
        Dim file = Path.Combine(m_folder, "cut.mp3")
        Dim d As New Downloader(Site & "t03&cut=1", file)

        Assert.Equal(enumDownloadState.STATE_COMPLETED, Run(d))

        ' At least one retry must be logged, yet the file must still hold the full 163 seconds.
        Assert.True(d.Logs.Contains("RETRY 1"), d.Logs)
        Assert.Equal(163, Zenvitor.AudioConverter.MediaInfo.GetInfo(file).Duration)
    End Sub

    <Fact>
    Public Sub AnAddressWithNoVideoEndsInTheFailedState()
        Dim d As New Downloader(Site & "none", Path.Combine(m_folder, "none.mp3"))

        Assert.Equal(enumDownloadState.STATE_ERROR, Run(d))

        ' Three retries are logged before the error state, and no output file is left behind.
        Assert.Contains("RETRY 3", d.Logs)
        Assert.False(IO.File.Exists(Path.Combine(m_folder, "none.mp3")))
    End Sub

    <Fact>
    Public Sub SavedTasksLoadBackPausedWithTheirFormatAndTags()
        ' A cache file of its own, so this queue does not mix with the other queue test.
        DownloadTask.CacheFile = Path.Combine(m_folder, "queue.xml")
        Directory.CreateDirectory(m_folder)
        ' ClearTask empties the queue before saving, so LoadTask returns just these two.
        DownloadTask.ClearTask()
        Dim saved As New DownloadTaskInfo With {.Url = Site & "t05", .OutputFile = Path.Combine(m_folder, "a.flac"), .Format = "FLAC",
            .State = enumDownloadState.STATE_DOWNLOADING, .Size = 1000, .Quality = enumDownloadQuality.Low, .ID3Album = "Duty Cycle", .TrackInfoDuration = 198000}
        Dim done As New DownloadTaskInfo With {.Url = Site & "t06", .State = enumDownloadState.STATE_COMPLETED}
        Assert.True(DownloadTask.SaveTask({saved, done}))

        Dim loaded = DownloadTask.LoadTask()

        Assert.Equal({saved.Url, done.Url}, loaded.Select(Function(t) t.Url))
        ' A task saved mid-download loads back paused; a completed one stays completed with
        ' progress 100.
        Assert.Equal(enumDownloadState.STATE_PAUSED, loaded(0).State)
        Assert.Equal(enumDownloadState.STATE_COMPLETED, loaded(1).State)
        Assert.Equal(100.0, loaded(1).Progress)
        Assert.Equal("FLAC", loaded(0).Format)
        Assert.Equal(enumDownloadQuality.Low, loaded(0).Quality)
        Assert.Equal(saved.OutputFile, loaded(0).OutputFile)
        Assert.Equal("Duty Cycle", loaded(0).ID3Album)
        Assert.Equal(198000, loaded(0).TrackInfoDuration)
    End Sub

    <Fact>
    Public Sub ATempFileGivesTheProgressOfALoadedTask()
        DownloadTask.CacheFile = Path.Combine(m_folder, "progress.xml")
        Directory.CreateDirectory(m_folder)
        DownloadTask.ClearTask()
        Dim output = Path.Combine(m_folder, "half.mp3")
        Directory.CreateDirectory(Path.Combine(m_folder, "temp"))
        ' 250 zero bytes in "temp", named after the output plus ".temp"; with Size 1000, LoadTask
        ' gives DownloadedSize 250 and Progress 250 / 1000 × 100 = 25.
        IO.File.WriteAllBytes(Path.Combine(m_folder, "temp", "half.mp3.temp"), New Byte(249) {})
        DownloadTask.SaveTask({New DownloadTaskInfo With {.Url = Site & "t03", .OutputFile = output, .Size = 1000}})

        Dim loaded = DownloadTask.LoadTask().Single()

        Assert.Equal(250, loaded.DownloadedSize)
        Assert.Equal(25.0, loaded.Progress)
    End Sub

    <Fact>
    Public Sub SiteIndexFindsEverySiteOfTheList()
        Dim sites = Downloader.SupportedSites

        ' No entry of the list may be empty or hold a line break.
        Assert.DoesNotContain(sites, Function(s) s.Contains(vbLf) OrElse s.Contains(vbCr) OrElse s = "")
        Assert.Equal("vimeo.com", sites(Downloader.GetSiteIndex("https://vimeo.com/123")))
        Assert.Equal("youtube.com", sites(Downloader.GetSiteIndex("https://www.youtube.com/watch?v=x")))
        Assert.Equal("video.example", sites(Downloader.GetSiteIndex(Site & "t01")))
        ' -1 for an unlisted host and for text that is no address at all.
        Assert.Equal(-1, Downloader.GetSiteIndex("https://unknown.example/v"))
        Assert.Equal(-1, Downloader.GetSiteIndex("not an address"))
    End Sub
End Class
