' Tests RadioSearch and RadioStation against the server fixture's station directory. It covers the
' genre, language and country lists, searches by keyword, language and country, station logos, and
' the stream address. It also checks the null results for an empty filter and an unreachable
' directory. The constructor empties the station image cache before each test.
Imports Zenvitor.Radio

''' <summary>
''' The jobs of part 004 and the rules by which it reads the station directory's pages, against the
''' stand-in directory (stubs/server/services/radio.py) and its station catalogue.
''' </summary>
<Collection("stub server")>
Public Class RadioTests

    Public Sub New(server As StandInServer)
        Zenvitor.CommUtilities.Config.AppName = "Zenvitor.Radio.Tests"
        ' Emptying the cache means GetImage cannot answer from a file an earlier test stored.
        For Each f In Directory.GetFiles(Config.StationImageCacheDir)
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub ListsLoad()
        Assert.Contains("Jazz", RadioSearch.GetGenreList().Select(Function(g) g.Name))
        Assert.Contains("de", RadioSearch.GetLangList().Select(Function(l) l.ID))
        Assert.Contains("Japan", RadioSearch.GetCountryList("english").Select(Function(c) c.Name))
    End Sub

    <Fact>
    Public Sub SearchForAGenreGivesItsStationsWithNamesAndLogos()
        Dim result = RadioSearch.Search("jazz", "", "")

        Assert.Equal({"Jazz & Blues (Late)", "Tokyo Night Jazz"}, result.Items.Select(Function(s) s.Name))
        For Each station In result.Items
            Using logo = RadioStation.GetImage(station.ID, station.Image)
                ' Downloaded logos are 48 pixels wide and the default image is 100, so width tells
                ' them apart.
                Assert.Equal(48, logo.Width)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub SearchForANameGivesThatStation()
        Assert.Equal({"Maple News"}, RadioSearch.Search("maple", "", "").Items.Select(Function(s) s.Name))
    End Sub

    <Fact>
    Public Sub PlaybackableUrlGivesTheStream()
        Dim station = RadioSearch.Search("maple", "", "").Items.Single()

        Dim url = RadioStation.GetPlaybackableUrl(station)

        ' The stream address must start with the directory's base URL and serve audio/mpeg data
        ' that opens with an ID3 header.
        Assert.StartsWith(Config.StationDirectoryUrl, url)
        Using client As New WebClient()
            Dim audio = client.DownloadData(url)
            Assert.Equal("audio/mpeg", client.ResponseHeaders("Content-Type"))
            Assert.Equal("ID3", Text.Encoding.ASCII.GetString(audio, 0, 3))
        End Using
    End Sub

    <Fact>
    Public Sub SearchWithoutMatchGivesNone()
        Dim result = RadioSearch.Search("zzzz", "", "")

        Assert.Empty(result.Items)
        ' No match gives an empty result with TotalCount 0, unlike an empty filter, which gives
        ' Nothing.
        Assert.Equal(0, result.TotalCount)
    End Sub

    <Fact>
    Public Sub PageGivesTotalOriginLogoAndTheSearchLanguageAsCulture()
        Dim result = RadioSearch.Search("", "en", "")

        Assert.Equal(3, result.TotalCount)
        Dim station = result.Items.First(Function(s) s.ID = "s02")
        Assert.Equal("London, GB", station.From)
        Assert.Equal("http://radio.vendor.example/logo/s02.png", station.Image)
        ' Culture is taken from the search's language filter, here "en".
        Assert.Equal("en", station.Culture)
    End Sub

    <Fact>
    Public Sub NamesAreHtmlAndJsDecodedAndOriginsReadAsUtf8()
        Assert.Equal("Rock 'n' Roll Radio", RadioSearch.Search("roll", "", "GB").Items.Single().Name)
        ' "München" checks that origins are read as UTF-8.
        Assert.Equal("München, DE", RadioSearch.Search("", "German", "").Items.Single().From)
    End Sub

    <Fact>
    Public Sub NoFilterGivesNothing()
        Assert.Null(RadioSearch.Search("", "", ""))
    End Sub

    <Fact>
    Public Sub UnreachableDirectoryGivesNothing()
        Dim directoryUrl = Config.StationDirectoryUrl
        Try
            ' The directory address is shared Config, so Finally restores it for later tests.
            Config.StationDirectoryUrl = "http://nowhere.example/"
            Assert.Null(RadioSearch.Search("jazz", "", ""))
        Finally
            Config.StationDirectoryUrl = directoryUrl
        End Try
    End Sub

    <Fact>
    Public Sub MissingOrOutsideLogoGivesTheDefaultImage()
        Using logo = RadioStation.GetImage("s99", "http://radio.vendor.example/logo/s99.png")
            Assert.Equal(100, logo.Width)
        End Using
        ' An id with "../" also falls back to the default, even though logo s01 exists.
        Using logo = RadioStation.GetImage("../s01", "http://radio.vendor.example/logo/s01.png")
            Assert.Equal(100, logo.Width)
        End Using
    End Sub
End Class
