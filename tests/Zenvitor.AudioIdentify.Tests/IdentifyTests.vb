Imports System.Net
Imports Zenvitor.AudioIdentify

''' <summary>
''' Part 001 through the stand-in server, and its JSON reading rules through a scripted service put in
''' the server's place. One class, so the tests run one after another: they share the proxy and the
''' identification count, which they keep under an app name of their own and remove afterwards.
''' </summary>
Public Class IdentifyTests
    Implements IClassFixture(Of StandInServer), IDisposable

    Private Const AppName As String = "Zenvitor.AudioIdentify.Tests"
    Private ReadOnly m_server As StandInServer
    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "zenvitor-identify-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_tempWavs As String()

    Public Sub New(server As StandInServer)
        m_server = server
        server.Route()
        Directory.CreateDirectory(m_dir)
        Zenvitor.CommUtilities.Config.AppName = AppName
        AudioIdentify.ResetIdentifiedCount()
        m_tempWavs = Directory.GetFiles(Path.GetTempPath(), "*.wav")
    End Sub

    ''' <summary>A tone of 40 s: audio the catalogue doesn't hold.</summary>
    Private Function Tone() As String
        Dim file = Path.Combine(m_dir, "tone.mp3")
        Using p = Process.Start(New ProcessStartInfo("ffmpeg", "-loglevel error -y -f lavfi -i sine=frequency=440:duration=40 """ & file & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Return file
    End Function

    ''' <summary>The temp WAV excerpts made since the test began and still there.</summary>
    Private Function LeftWavs() As String()
        Return Directory.GetFiles(Path.GetTempPath(), "*.wav").Except(m_tempWavs).ToArray()
    End Function

    ''' <summary>Three in a row: each cover's response is released, so the third finds its cover too.</summary>
    <Fact>
    Public Sub IdentifiesCatalogueTracksEachWithItsCover()
        Dim tags = {"t05", "t06", "t04"}.Select(Function(id) AudioIdentify.GetTag(m_server.Download("http://video.example/media/" & id & ".mp3", Path.Combine(m_dir, id & ".mp3")), True)).ToArray()

        Dim tag = tags(0)
        Assert.NotNull(tag)
        Assert.Equal("Odd Harmonics", tag.Title)
        Assert.Equal("The Squares", tag.AlbumArtist)
        Assert.Equal("The Squares", tag.Performer)
        Assert.Equal("Duty Cycle", tag.Album)
        Assert.Equal("rock", tag.Genre)
        Assert.Equal({"Odd Harmonics", "Clipping Point", "Hard Edges"}, tags.Select(Function(t) t.Title))
        Assert.All(tags, Sub(t) Assert.Equal(300, t.Pictures.Single().Width))
        Assert.Equal(3, AudioIdentify.IdentifiedCount())
        Assert.Empty(LeftWavs())
    End Sub

    <Fact>
    Public Sub UnknownAudioIsNoMatch()
        Assert.Null(AudioIdentify.GetTag(Tone(), True))
        Assert.Equal(0, AudioIdentify.IdentifiedCount())
        Assert.Empty(LeftWavs())
    End Sub

    <Fact>
    Public Sub SecondKeyIsTriedWhenTheFirstRequestFails()
        Using service As New ScriptedService(Function(key) If(key = "YOUR_ACCESS_KEY_1", Tuple.Create(500, "busy"),
                                                 Tuple.Create(200, "{""metadata"":{""music"":[{""title"":""T"",""album"":{""name"":""A""},""artists"":[{""name"":""X""}]}]}}")))
            Dim tag = AudioIdentify.GetTag(Tone(), False)

            Assert.Equal({"YOUR_ACCESS_KEY_1", "YOUR_ACCESS_KEY_2"}, service.Keys)
            Assert.Equal("T", tag.Title)
        End Using
        Assert.Equal(1, AudioIdentify.IdentifiedCount())
        Assert.Empty(LeftWavs())
    End Sub

    ''' <summary>
    ''' Results come from metadata.music, else metainfos; the album is album.name, else the plain album
    ''' field; the artists are artists[].name joined by ", ", else the plain artist field.
    ''' </summary>
    <Theory>
    <InlineData("{""metadata"":{""music"":[{""title"":""T"",""album"":{""name"":""A""},""artists"":[{""name"":""X""},{""name"":""Y""}],""genres"":[{""name"":""g1""},{""name"":""g2""}]}]}}", "T|A|X, Y|g1, g2")>
    <InlineData("{""metainfos"":[{""title"":""T"",""album"":""A"",""artist"":""X""}]}", "T|A|X|")>
    <InlineData("{""metadata"":{""music"":[{""title"":""M"",""album"":""B"",""artist"":""Z""}]},""metainfos"":[{""title"":""T"",""album"":""A"",""artist"":""X""}]}", "M|B|Z|")>
    Public Sub ReadsTheAnswersFields(answer As String, expected As String)
        Using service As New ScriptedService(Function(key) Tuple.Create(200, answer))
            Dim tag = AudioIdentify.GetTag(Tone(), False)

            Assert.Equal(expected, String.Join("|", tag.Title, tag.Album, tag.AlbumArtist, tag.Genre))
            Assert.Equal(tag.AlbumArtist, tag.Performer)
        End Using
    End Sub

    <Theory>
    <InlineData("{""status"":{""msg"":""No result"",""code"":1001}}")>
    <InlineData("{""metadata"":{""music"":[]}}")>
    Public Sub AnswerWithoutResultsIsNoMatch(answer As String)
        Using service As New ScriptedService(Function(key) Tuple.Create(200, answer))
            Assert.Null(AudioIdentify.GetTag(Tone(), False))
            Assert.Equal(2, service.Keys.Count)
        End Using
        Assert.Equal(0, AudioIdentify.IdentifiedCount())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_server.Route()
        AudioIdentify.ResetIdentifiedCount()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & AppName, False)
        For Each folder In {m_dir, Config.UserAppDataPath, Config.UserLocalAppDataPath, Config.UserProgramDataPath}
            Try
                Directory.Delete(folder, True)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Takes the identification service's place (as this process's proxy) and answers each request
    ''' with reply(access_key): an HTTP status and a body.
    ''' </summary>
    Private Class ScriptedService
        Implements IDisposable

        Private ReadOnly m_listener As New HttpListener()
        Public ReadOnly Keys As New List(Of String)

        Public Sub New(reply As Func(Of String, Tuple(Of Integer, String)))
            Dim port = StandInServer.FreePort()
            m_listener.Prefixes.Add("http://*:" & port & "/")
            m_listener.Start()
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
            Threading.Tasks.Task.Run(Sub()
                                         Try
                                             Do
                                                 Dim c = m_listener.GetContext()
                                                 Dim form = Web.HttpUtility.ParseQueryString(New StreamReader(c.Request.InputStream).ReadToEnd())
                                                 Keys.Add(form("access_key"))
                                                 Dim r = reply(form("access_key"))
                                                 Dim body = Text.Encoding.UTF8.GetBytes(r.Item2)
                                                 c.Response.StatusCode = r.Item1
                                                 c.Response.OutputStream.Write(body, 0, body.Length)
                                                 c.Response.Close()
                                             Loop
                                         Catch
                                         End Try
                                     End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_listener.Close()
        End Sub
    End Class
End Class
