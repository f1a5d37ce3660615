' Exercises Library's playlists and folder scanning on tones made by ffmpeg. Setting
' Config.AppName to a test name moves the application data folder, and the constructor deletes its
' XML files, so each test starts with only the recorded playlist. GetPlaylists gives pairs of name
' and file count. Dispose removes both the tone folder and that data folder.
Imports Zenvitor.AudioLibrary

''' <summary>
''' Playlists live in the application data folder, which these tests point at a folder of their own
''' (one class, so the tests run one after another).
''' </summary>
Public Class LibraryTests
    Implements IDisposable

    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "zenvitor-lib-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_dir)
        ' This must come before the loop: Config.UserAppDataDir is read only after the name is
        ' set, so the deletion hits the test's folder, not the application's.
        Zenvitor.CommUtilities.Config.AppName = "Zenvitor.AudioLibrary.Tests"
        For Each f In Directory.GetFiles(Config.UserAppDataDir, "*.xml")
            File.Delete(f)
        Next
    End Sub

    ''' <summary>A 440 Hz tone made by ffmpeg, with the given extra output arguments.</summary>
    Private Function Tone(name As String, seconds As Integer, Optional args As String = "") As String
        Dim file = Path.Combine(m_dir, name)
        ' Extra arguments go before the output path, e.g. -metadata pairs that write tags Library
        ' reads back.
        Dim psi As New ProcessStartInfo("ffmpeg", String.Format("-loglevel error -y -f lavfi -i sine=frequency=440:duration={0} {1} ""{2}""", seconds, args, file)) With {.UseShellExecute = False}
        Using p = Process.Start(psi)
            p.WaitForExit()
        End Using
        Return file
    End Function

    <Fact>
    Public Sub PlaylistListsTheFilesAdded()
        Dim mp3 = Tone("song.mp3", 4, "-metadata title=Song -metadata artist=Singer -metadata album=Album")
        Dim wav = Tone("tone.wav", 3)

        ' A name with & checks that such characters survive being saved and read back.
        Assert.True(Library.CreatePlaylist("Rock & Roll"))
        Assert.True(Library.AppendFiles({mp3, wav}, "Rock & Roll"))
        Assert.Contains(New KeyValuePair(Of String, Integer)("Rock & Roll", 2), Library.GetPlaylists())

        Dim files = Library.GetFilesFromPlaylist("Rock & Roll")
        ' Files come back in the order they were appended.
        Assert.Equal({mp3, wav}, files.Select(Function(f) f.FileName))
        Assert.Equal(New FileInfo(mp3).Length, files(0).Size)
        Assert.Equal(4, files(0).Duration)
        Assert.Equal("00:04", files(0).FormatedDuration)
        Assert.Equal("Song", files(0).Tag.Title)
        Assert.Equal("Singer", files(0).Tag.Performer)
        Assert.Equal("Album", files(0).Tag.Album)
        Assert.Equal(3, files(1).Duration)

        Assert.True(Library.RenamePlaylist("Rock & Roll", "Blues"))
        ' With False the file stays on disk, as File.Exists below shows. The rename must also have
        ' carried the entries over to Blues.
        Assert.True(Library.RemoveFilesFromPlaylist({wav}, False, "Blues"))
        Assert.Equal({mp3}, Library.GetFilesFromPlaylist("Blues").Select(Function(f) f.FileName))
        Assert.True(File.Exists(wav))
        Assert.Contains(New KeyValuePair(Of String, Integer)("Blues", 1), Library.GetPlaylists())
        ' Once renamed, the old name has no playlist, and the getter answers Nothing rather than
        ' an empty list.
        Assert.Null(Library.GetFilesFromPlaylist("Rock & Roll"))

        Assert.True(Library.DeletePlaylist("Blues"))
        ' Deleting leaves only the recorded playlist, which stays listed although nothing was
        ' added to it here.
        Assert.Equal({Config.RecordedPlaylistName}, Library.GetPlaylists().Select(Function(p) p.Key))
    End Sub

    <Fact>
    Public Sub RecordedPlaylistKeepsItsNameWhenFilledByDefault()
        Assert.Equal(New KeyValuePair(Of String, Integer)(Config.RecordedPlaylistName, 0), Library.GetPlaylists().Single())
        Dim wav = Tone("rec.wav", 1)

        ' With no playlist named, AppendFiles fills the recorded playlist and writes
        ' Config.RecordedPlaylistFile.
        Assert.True(Library.AppendFiles({wav}))

        Assert.Equal(New KeyValuePair(Of String, Integer)(Config.RecordedPlaylistName, 1), Library.GetPlaylists().Single())
        Assert.Equal(wav, Library.GetFilesFromPlaylist(Config.RecordedPlaylistName).Single().FileName)
        Assert.True(File.Exists(Config.RecordedPlaylistFile))
    End Sub

    <Theory>
    <InlineData("a.MP3", True)>
    <InlineData("b.flac", True)>
    <InlineData("c.oga", True)>
    <InlineData("d.txt", False)>
    <InlineData("e.mp3.bak", False)>
    Public Sub SupportedFormatsGoByExtension(name As String, supported As Boolean)
        ' Only the last extension counts, in any case: a.MP3 passes, e.mp3.bak does not.
        Assert.Equal(supported, Library.IsSupportedFormat(name))
    End Sub

    <Fact>
    Public Sub FolderScanSkipsUnsupportedFiles()
        Dim wav = Tone("x.wav", 1)
        File.WriteAllText(Path.Combine(m_dir, "readme.txt"), "text")

        ' readme.txt is skipped, leaving only the WAV.
        Assert.Equal({wav}, Library.GetFilesFromDir(m_dir).Select(Function(f) f.FileName))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleanup errors are ignored, so they can't fail a test.
        Try
            Directory.Delete(m_dir, True)
            Directory.Delete(Config.UserAppDataDir, True)
        Catch
        End Try
    End Sub
End Class
