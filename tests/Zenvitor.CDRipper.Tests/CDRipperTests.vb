' Exercises CDRipper through the shared Drive fixture: device lookup, CDDB info and cover events,
' ripping to files, encoder presets, cancelling, an empty drive and the format lists. Each
' CDRipper call that touches the drive goes through m_drive.Ui, so it runs on the fixture's
' message-loop thread. The constructor subscribes Ripping to the static onRipping event. Ripping
' records every state into m_states and signals m_ripped on Completed or Failed. Rip resets that
' signal before starting, so each wait covers only the rip just started, and Dispose unsubscribes
' and deletes the output folder.
Imports System.Threading
Imports Zenvitor.CDRipper

''' <summary>
''' Part 003 over the drive stand-in holding two tracks, its CDDB and covers from the stand-in server.
''' One class, so the tests run one after another (the drive, the recorder and its events are shared).
''' </summary>
Public Class CDRipperTests
    Implements IClassFixture(Of Drive), IDisposable

    ''' <summary>
    ''' The class fixture, built once and shared by every test here: the message-loop thread, the
    ''' drive folder and the servers-available signal.
    ''' </summary>
    Private ReadOnly m_drive As Drive
    ''' <summary>
    ''' A fresh folder name for each test instance, such as "zenvitor-rip-" followed by the 32 hex
    ''' digits of a Guid in "N" format; Dispose deletes it.
    ''' </summary>
    Private ReadOnly m_out As String = Path.Combine(Path.GetTempPath(), "zenvitor-rip-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Rip states in the order they arrive; writes are locked because they come from the
    ''' message-loop thread while the test thread reads.
    ''' </summary>
    Private ReadOnly m_states As New List(Of enumRipState)
    ''' <summary>
    ''' Only Completed or Failed set this, and Rip resets it, so a Wait returns only when the rip it
    ''' started has ended.
    ''' </summary>
    Private ReadOnly m_ripped As New ManualResetEventSlim()

    Public Sub New(drive As Drive)
        m_drive = drive
        ' onRipping is a static event, so Dispose must remove this handler or an earlier instance
        ' would keep recording later tests' rips.
        AddHandler CDRipper.onRipping, AddressOf Ripping
    End Sub

    Private Sub Ripping(e As CDRipperEventArgs)
        SyncLock m_states
            m_states.Add(e.State)
        End SyncLock
        ' Completed and Failed are the only two states that end a wait.
        If e.State = enumRipState.Completed OrElse e.State = enumRipState.Failed Then m_ripped.Set()
    End Sub

    Private Function Device() As DeviceInfo
        ' Single() fails the test unless exactly one device is listed.
        Return m_drive.Ui(Function() CDRipper.GetDevices().Single())
    End Function

    Private Function Seconds(file As String) As Double
        ' With nw=1:nk=1, ffprobe prints only the duration value, e.g. "184.03", with no section
        ' or key name; the quotes keep paths with spaces whole.
        Dim psi As New ProcessStartInfo("ffprobe", "-v error -show_entries format=duration -of default=nw=1:nk=1 """ & file & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            ' Invariant culture, so "184.03" parses with a dot whatever the machine's locale.
            Return Double.Parse(p.StandardOutput.ReadToEnd(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Sub Rip(dev As DeviceInfo, tracks As TrackInfo(), quality As String, folder As String, Optional format As String = "MP3")
        m_ripped.Reset()
        ' SeparateFile gives each track its own file, which the tests count and measure.
        m_drive.Ui(Sub() CDRipper.StartRip(dev, tracks, format, quality, folder, enumRipType.SeparateFile, 0))
    End Sub

    <Fact>
    Public Sub ListsTheDriveWithItsTracksAndAlbumInfo()
        Dim info As CDRipperCddbInfo = Nothing
        Dim cover As Drawing.Image = Nothing
        Dim got As New ManualResetEventSlim(), gotCover As New ManualResetEventSlim()
        Dim onInfo As CDRipper.onCddbInfoAvailableEventHandler = Sub(i, d)
                                                                      info = i
                                                                      got.Set()
                                                                  End Sub
        Dim onCover As CDRipper.onCddbCDCoverAvailableEventHandler = Sub(d, img)
                                                                          cover = img
                                                                          gotCover.Set()
                                                                      End Sub
        ' Handlers go on before FetchCDDBInfo, so neither event can be missed.
        AddHandler CDRipper.onCddbInfoAvailable, onInfo
        AddHandler CDRipper.onCddbCDCoverAvailable, onCover
        Try
            Dim dev = Device()
            Assert.Equal(enumCdStatus.Ready, m_drive.Ui(Function() CDRipper.DetectDeviceState(dev)))
            ' Drive sets this signal from onCddbServersAvailable; fetching earlier would have no
            ' server to ask.
            Assert.True(m_drive.ServersAvailable.Wait(20000))
            m_drive.Ui(Sub() CDRipper.FetchCDDBInfo(dev))
            Assert.True(got.Wait(20000))

            Assert.Equal(enumCDDBInfoState.Success, info.State)
            Assert.Equal({"Pure Tones", "The Sines", "pop", "2011"}, {info.AlbumTitle, info.AlbumArtist, info.AlbumGenre, info.AlbumYear})
            Dim tracks = m_drive.Ui(Function() CDRipper.GetTracks(dev))
            Assert.Equal({"Morning Sine", "Quiet Carrier"}, tracks.Select(Function(t) t.Title))
            Assert.Equal({184, 207}, tracks.Select(Function(t) t.Duration))
            ' Whole seconds formatted as mm:ss: 184 → 03:04, 207 → 03:27.
            Assert.Equal({"03:04", "03:27"}, tracks.Select(Function(t) t.DurationString))
            ' The cover event is waited on separately because it can arrive after the info event.
            Assert.True(gotCover.Wait(20000))
            Assert.Equal(300, cover.Width)
        Finally
            ' These events are static, so the handlers are removed even when an assert fails.
            RemoveHandler CDRipper.onCddbInfoAvailable, onInfo
            RemoveHandler CDRipper.onCddbCDCoverAvailable, onCover
        End Try
    End Sub

    <Fact>
    Public Sub RipsBothTracksToMp3()
        Dim dev = Device()
        Dim tracks = m_drive.Ui(Function() CDRipper.GetTracks(dev))

        Rip(dev, tracks, "High", m_out)

        Assert.True(m_ripped.Wait(120000))
        ' The rip must end with Completed and must have passed through Ripping.
        Assert.Equal(enumRipState.Completed, m_states.Last())
        Assert.Contains(enumRipState.Ripping, m_states)
        Dim files = Directory.GetFiles(m_out, "*.mp3").OrderBy(Function(f) f).ToArray()
        Assert.Equal(tracks.Select(Function(t) t.Title & ".mp3").OrderBy(Function(f) f), files.Select(Function(f) Path.GetFileName(f)))
        ' Titles are sorted the same way as the files, so index i pairs each file with its own
        ' track's duration, e.g. 184 allows 183 to 185 seconds.
        Dim lengths = tracks.OrderBy(Function(t) t.Title & ".mp3").Select(Function(t) t.Duration).ToArray()
        For i = 0 To 1
            Assert.InRange(Seconds(files(i)), lengths(i) - 1, lengths(i) + 1)
        Next
    End Sub

    <Fact>
    Public Sub QualityNamesPickTheEncoderPreset()
        Dim dev = Device()
        Dim first = m_drive.Ui(Function() CDRipper.GetTracks(dev)).Take(1).ToArray()

        ' Each format rips the first track at High and at Low into its own folder, so each folder
        ' holds exactly one file.
        For Each kind In {"MP3", "OGG", "AAC"}
            Rip(dev, first, "High", Path.Combine(m_out, kind, "high"), kind)
            Assert.True(m_ripped.Wait(120000))
            Rip(dev, first, "Low", Path.Combine(m_out, kind, "low"), kind)
            Assert.True(m_ripped.Wait(120000))

            Dim high = New FileInfo(Directory.GetFiles(Path.Combine(m_out, kind, "high")).Single()).Length
            Dim low = New FileInfo(Directory.GetFiles(Path.Combine(m_out, kind, "low")).Single()).Length
            ' High must give the larger file; the message names the format and both sizes.
            Assert.True(high > low, String.Format("{0}: high {1} bytes, low {2} bytes", kind, high, low))
        Next
    End Sub

    <Fact>
    Public Sub CancelStopsARip()
        Dim dev = Device()
        Dim tracks = m_drive.Ui(Function() CDRipper.GetTracks(dev))
        Dim watch = Stopwatch.StartNew()

        Rip(dev, tracks, "High", m_out)
        ' Polls until Ripping is recorded, so StopRip hits a rip in progress rather than one not
        ' yet started.
        Do Until m_states.Contains(enumRipState.Ripping)
            Thread.Sleep(10)
        Loop
        m_drive.Ui(Sub() CDRipper.StopRip())

        Assert.True(m_ripped.Wait(10000))
        ' The cancel must end the rip within 10 seconds of its start.
        Assert.True(watch.Elapsed.TotalSeconds < 10)
        Assert.False(m_drive.Ui(Function() CDRipper.IsRipping))
        ' The track being ripped leaves no file; one ripped before the cancel stays whole.
        Dim files = Directory.GetFiles(m_out)
        ' At most one file may remain, and any file that does must have the first track's full
        ' length, within one second.
        Assert.True(files.Length <= 1, String.Join(", ", files))
        Assert.All(files, Sub(f) Assert.InRange(Seconds(f), tracks(0).Duration - 1, tracks(0).Duration + 1))
    End Sub

    <Fact>
    Public Sub EmptyDriveIsNotReady()
        ' Under m_out, so Dispose removes it with the rest.
        Dim empty = Path.Combine(m_out, "empty")
        Directory.CreateDirectory(empty)
        Dim statuses As New List(Of Boolean)
        Dim onStatus As CDRipper.onCDPlayerStatusChangedEventHandler = Sub(d, ready) statuses.Add(ready)
        AddHandler CDRipper.onCDPlayerStatusChanged, onStatus
        Dim dev = Device()
        ' Pointing the drive variable at an empty folder makes the drive hold no disc; Finally
        ' points it back to m_drive.Folder so later tests see the two tracks.
        Environment.SetEnvironmentVariable("ZENVITOR_CD_FOLDER", empty)
        Try
            Assert.Equal(enumCdStatus.Closed, m_drive.Ui(Function() CDRipper.DetectDeviceState(dev)))
            Assert.Null(m_drive.Ui(Function() CDRipper.GetTracks(dev)))
            Dim until = DateTime.Now.AddSeconds(5)
            ' Polls for up to 5 seconds, reading statuses on the message-loop thread where the
            ' handler adds to it.
            Do Until m_drive.Ui(Function() statuses.Contains(False)) OrElse DateTime.Now > until
                Thread.Sleep(50)
            Loop
            Assert.Contains(False, statuses)

            ' A rip of a made-up track on the empty drive must end in Failed, within 5 seconds.
            Rip(dev, {New TrackInfo With {.Index = 1, .Title = "Track 01"}}, "High", m_out)
            Assert.True(m_ripped.Wait(5000))
            Assert.Equal(enumRipState.Failed, m_states.Last())
        Finally
            Environment.SetEnvironmentVariable("ZENVITOR_CD_FOLDER", m_drive.Folder)
            RemoveHandler CDRipper.onCDPlayerStatusChanged, onStatus
        End Try
    End Sub

    <Theory>
    <InlineData("MP3", True)>
    <InlineData("flac", True)>
    <InlineData(" Wav ", False)>
    <InlineData("WMA", False)>
    Public Sub OnlyWavAndWmaHaveNoQualityChoice(format As String, expected As Boolean)
        ' The expected values: MP3 and "flac" offer a quality choice, while " Wav " and WMA do
        ' not.
        Assert.Equal(expected, CDRipper.HasQualityChoose(format))
    End Sub

    <Fact>
    Public Sub FormatAndQualityLists()
        ' WMA is offered as the encoder is there (Debian's ffmpeg has wmav2).
        Assert.Equal({"MP3", "AAC", "OGG", "WMA", "FLAC", "WAV"}, m_drive.Ui(Function() CDRipper.OutputFormats))
        ' Assert.Equal compares in order, so both lists must keep exactly this order.
        Assert.Equal({"High", "Standard", "Low"}, CDRipper.AudioQualitys)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler CDRipper.onRipping, AddressOf Ripping
        ' The empty Catch keeps a missing folder or a file still held open from failing teardown.
        Try
            Directory.Delete(m_out, True)
        Catch
        End Try
    End Sub
End Class
