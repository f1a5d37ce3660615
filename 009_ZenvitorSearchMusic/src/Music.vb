' Searches Last.fm for tracks matching a keyword, or for an artist's top tracks, on a background
' thread and reports progress through shared events. Start stores the keyword and search type in
' shared fields and runs findTracks on a new thread. findTracks parses one page of results, raises
' onFoundResult, then starts one asynchronous track.getInfo download per track;
' fillTrackDetailsInfo raises onFoundTracks as each download arrives and counts down
' m_currentItemsCount, raising onCompleted when it reaches zero. A track search with no Last.fm
' results falls back to a YouTube search through an external helper process. GetPlayableEntry
' resolves a track to a YouTube audio entry through an in-memory cache, GetImage keeps a disk
' cache of cover images, and the shared constructor starts a thread that deletes cached images
' older than 30 days.
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq
Imports System.Xml
Imports Zenvitor.CommUtilities
Imports System.Globalization

Public Class Music

    ''' <summary>
    ''' Matches any four-digit number from 1900 to 2099 anywhere in the text.
    ''' ProcessOriginalTrackTitle collects these matches so ProcessTitle keeps them instead of
    ''' blanking them.
    ''' </summary>
    Const TitleYear As String = "(19|20)[\d]{2}" 'regex 年便于配对1960 1970 1999 2013
    ''' <summary>
    ''' Used unanchored with IsMatch on lowercased titles, so one occurrence of any of these words
    ''' sets HasTrustedWords. That flag carries a 0.2 weight in the comparer's score. ProcessTitle
    ''' strips the same words before titles are compared.
    ''' </summary>
    Const TitleTrustedWords As String = "(original)|(lyrics)|(official)|(translation)|(album\s*version)" '不要完全匹配会造成有的title判断不全，3个单词都不匹配就是匹配满分，匹配到1个就是2/3匹配量,实际一个没用全就没事

#Region " Events "
    ''' <summary>
    ''' These shared events are raised from the search thread or from WebClient completion
    ''' callbacks, not necessarily from the UI thread. A Windows Forms handler has to marshal to the
    ''' UI thread before it touches controls.
    ''' </summary>
    Public Shared Event onFoundResult(Result As SearchResult) '找到资源(必然的，listen次数大于0的肯定有资源，版权指的是资源是不是有版权)
    Public Shared Event onFoundTracks(Tracks As Zenvitor.SearchMusic.TrackItem()) '找到歌曲信息(显示歌曲信息)（AZ筛选找到新歌曲显示），找到歌曲信息还不知道有没有资源，目前的这种处理方式为了处理20+(用户体验的考虑)
    ''' <summary>
    ''' HasMoreResult is TotalResults &gt; ItemsPerPage * CurrentPage when raised from
    ''' fillTrackDetailsInfo. The YouTube fallback passes a fixed value, and a missing artist track
    ''' list passes False.
    ''' </summary>
    Public Shared Event onCompleted(HasMoreResult As Boolean) '搜索完成
    Public Shared Event onError(ErrorMessage As String)
#End Region

#Region " Properties "

    ''' <summary>
    ''' Page size used when a response carries no itemsPerPage or perPage value.
    ''' </summary>
    Private Shared Property CountPerPage As Int16 = 10

#End Region

    ''' <summary>
    ''' Written by Start on the caller's thread and read by findTracks on the search thread.
    ''' </summary>
    Private Shared m_keyword As String = String.Empty
    Private Shared m_currentSearchType As enumSearchMusicType = enumSearchMusicType.Track
    Private Shared m_cleanThread As Thread = Nothing
    Private Shared m_seachThread As Thread = Nothing
    ''' <summary>
    ''' Kept between calls so a load-more request with the same keyword advances CurrentPage. Start
    ''' clears it for a new search.
    ''' </summary>
    Private Shared m_searchResult As SearchResult = Nothing
    ''' <summary>
    ''' Number of detail downloads still outstanding for the current page. It is set to the page's
    ''' track count before any download completes and is decremented once per completion.
    ''' </summary>
    Private Shared m_currentItemsCount As Integer = 0

    ''' <summary>
    ''' "json" selects the JObject branch of the track search, and any other value selects the XML
    ''' branch. The artist search and the detail downloads parse XML in either case.
    ''' </summary>
    Private Shared m_lastfmFormat As String = "json"
    ''' <summary>
    ''' Created lazily by the first get or add. It lives for the whole process and has no eviction.
    ''' </summary>
    Private Shared m_cacheEntry As Dictionary(Of String, YouTubeMusicEntry) = Nothing

#Region " Utility methods "

    ''' <summary>
    ''' Runs on the search thread. It fetches one page for the current keyword and search type,
    ''' fills TrackItems, and starts a detail download for each one. Events report totals first,
    ''' then tracks, then completion.
    ''' </summary>
    Private Shared Sub findTracks()
        Try
            ' With the same keyword (load more), the previous result is reused and the next page
            ' is requested. Any other keyword starts from a fresh SearchResult at whatever page it
            ' initialises.
            If m_searchResult IsNot Nothing AndAlso m_searchResult.Keyword = m_keyword Then
                m_searchResult.CurrentPage += 1
            Else
                m_searchResult = New SearchResult()
                m_searchResult.Keyword = m_keyword
            End If

            Select Case m_currentSearchType
                Case enumSearchMusicType.Track
                    Dim tracks() As TrackItem = Nothing
                    Dim url As String = BuildUrl.LastFM("track.search", String.Format("track={0}&page={1}", Uri.EscapeDataString(m_keyword), m_searchResult.CurrentPage), m_lastfmFormat, 10)

                    Try
                        ' An empty or whitespace response skips both parsers and leaves tracks
                        ' Nothing, so the YouTube fallback below runs.
                        Dim content As String = EasyHttp.Get(url).Html
                        Dim xmlDoc As XmlDocument
                        Dim jsonDoc As JObject

                        If Not String.IsNullOrWhiteSpace(content) Then
                            If m_lastfmFormat = "json" Then
                                jsonDoc = JObject.Parse(content)
                                Dim resultNode As JObject = jsonDoc("results")
                                If resultNode IsNot Nothing Then
                                    ' The JSON keys include the literal "opensearch:" prefix.
                                    ' GetJsonNodeInnerText returns text, with the defaults
                                    ' converted to strings.
                                    m_searchResult.TotalResults = GetJsonNodeInnerText(resultNode, "opensearch:totalResults", 0)
                                    m_searchResult.ItemsPerPage = GetJsonNodeInnerText(resultNode, "opensearch:itemsPerPage", CountPerPage)

                                    ' A zero total is replaced so that paging stays possible. For
                                    ' example, with 10 per page, hasMoreContent is 99 > 10*1 on
                                    ' page 1 and stays true until page 10, where 99 > 100 fails.
                                    If m_searchResult.TotalResults = 0 Then
                                        m_searchResult.TotalResults = 99 '猜想一下	
                                    End If

                                    Logger.Log.i(String.Format("Found results => {0}, TotalResults: {1}, ItemsPerPage: {2}, CurrentPage: {3}", m_keyword, m_searchResult.TotalResults, m_searchResult.ItemsPerPage, m_searchResult.CurrentPage))
                                    ' Raised before the track list is read, so listeners get the
                                    ' totals before any track arrives.
                                    RaiseEvent onFoundResult(m_searchResult)

                                    ' If "trackmatches" is absent, the first index yields Nothing
                                    ' and the second index throws. The catch below only logs it,
                                    ' which leaves tracks Nothing so the YouTube fallback runs.
                                    Dim tracksNode As JArray = resultNode("trackmatches")("track")
                                    If tracksNode IsNot Nothing Then
                                        Dim i As Integer = 0

                                        ' The counter is set to its full value before the first
                                        ' download starts. An early completion therefore cannot
                                        ' bring it to zero while later downloads are still being
                                        ' started.
                                        m_currentItemsCount = tracksNode.Count

                                        For Each node As JObject In tracksNode
                                            ' The array grows by one slot per node. An empty list
                                            ' leaves tracks Nothing, which triggers the YouTube
                                            ' fallback.
                                            ReDim Preserve tracks(i)
                                            tracks(i) = New TrackItem
                                            With tracks(i)
                                                .TrackName = GetJsonNodeInnerText(node, "name", "")
                                                .ArtistName = GetJsonNodeInnerText(node, "artist", "")
                                                .ImageUrl = Utils.GetTrackImageURL(node)
                                                .Listeners = GetJsonNodeInnerText(node, "listeners", "")
                                                .TrackID = GetJsonNodeInnerText(node, "mbid", "")
                                                .GUID = Guid.NewGuid.ToString
                                                ' Tracks are not raised here. Each one reaches
                                                ' listeners only through onFoundTracks when its own
                                                ' detail download completes, in completion order.
                                                getTrackDetailsInfo(tracks(i)) '######
                                            End With

                                            i += 1
                                        Next
                                    End If
                                Else
                                    Logger.Log.w(String.Format("Could not find any results for keyword: {0}", m_keyword))
                                End If
                            Else
                                ' The XML branch declares the opensearch prefix on <results> so
                                ' that the prefixed element names in the response can be loaded.
                                If content.Contains("<results>") Then
                                    content = content.Replace("<results>", "<results xmlns:opensearch=""http://a9.com/-/spec/opensearch/1.1/"">")
                                End If
                                Dim xmlStream As MemoryStream = Utils.GetStreamFromString(content)

                                xmlDoc = New XmlDocument
                                ' With no resolver, loading does not fetch any external DTD or
                                ' entity.
                                xmlDoc.XmlResolver = Nothing
                                xmlDoc.Load(xmlStream)
                                xmlDoc.NameTable.Add("http://a9.com/-/spec/opensearch/1.1/")
                                Dim resultNode = xmlDoc.SelectSingleNode("/lfm/results")
                                If resultNode IsNot Nothing Then
                                    m_searchResult.TotalResults = Utils.GetXMLNodeInnerText(resultNode, "opensearch:totalResults", 0)
                                    m_searchResult.ItemsPerPage = Utils.GetXMLNodeInnerText(resultNode, "opensearch:itemsPerPage", CountPerPage)

                                    Logger.Log.i(String.Format("Found results => {0}, TotalResults: {1}, ItemsPerPage: {2}, CurrentPage: {3}", m_keyword, m_searchResult.TotalResults, m_searchResult.ItemsPerPage, m_searchResult.CurrentPage))
                                    RaiseEvent onFoundResult(m_searchResult)

                                    Dim tracksNode = resultNode.SelectNodes("trackmatches/track")

                                    If tracksNode IsNot Nothing Then
                                        Dim i As Integer = 0

                                        m_currentItemsCount = tracksNode.Count

                                        For Each node As XmlNode In tracksNode
                                            ReDim Preserve tracks(i)
                                            tracks(i) = New TrackItem
                                            With tracks(i)
                                                .TrackName = Utils.GetXMLNodeInnerText(node, "name", "")
                                                .ArtistName = Utils.GetXMLNodeInnerText(node, "artist", "")
                                                .ImageUrl = Utils.GetTrackImageURL(node)
                                                .Listeners = Utils.GetXMLNodeInnerText(node, "listeners", "")
                                                .TrackID = Utils.GetXMLNodeInnerText(node, "mbid", "")

                                                .GUID = Guid.NewGuid.ToString

                                                getTrackDetailsInfo(tracks(i)) '######
                                            End With
                                            i += 1
                                        Next
                                    End If
                                Else
                                    Logger.Log.w(String.Format("Could not find any results for keyword: {0}", m_keyword))
                                End If
                            End If

                        End If
                    Catch ex As Exception
                        Logger.Log.e(ex)
                    End Try

                    '从lastFM取不到再从youtube取
                    '替换加载更多的时候如果lastFM没有得话再从youtube取，并把之前的都加进来
                    Try
                        ' This YouTube fallback fills tracks straight from the helper output and
                        ' starts no detail downloads. With results it reports a fixed 100 total at
                        ' 20 per page and raises onCompleted itself. With no results it reports
                        ' zero totals and completes with no more results.
                        If tracks Is Nothing Then
                            Logger.Log.w(String.Format("Could not find any results from last fm, now searching from youtube...", m_keyword))
                            Dim provider = New YoutubeVideoEntriesProvider2()

                            ' The keyword is passed as the track name with an empty artist. The
                            ' helper query therefore becomes ytsearch:" - keyword".
                            Dim youtubeResult = provider.GetEntries(m_keyword, "")
                            If youtubeResult IsNot Nothing AndAlso youtubeResult.Length > 0 Then
                                Dim i As Integer = 0
                                ' These tracks get no detail downloads, so this path raises
                                ' onCompleted itself and the counter is not consumed.
                                m_currentItemsCount = youtubeResult.Length
                                For Each item As YouTubeMusicEntry In youtubeResult
                                    ReDim Preserve tracks(i)
                                    tracks(i) = New TrackItem
                                    With tracks(i)
                                        .TrackName = item.Title
                                        .ArtistName = item.ChannelTitle
                                        .Duration = item.Duration
                                        .YouTubePageUrl = item.Url
                                        .ImageUrl = item.Thumbnail
                                        .GUID = Guid.NewGuid.ToString
                                    End With
                                    i += 1
                                Next
                                m_searchResult.TotalResults = 100
                                m_searchResult.ItemsPerPage = 20
                                RaiseEvent onFoundResult(m_searchResult)
                                RaiseEvent onFoundTracks(tracks)
                                RaiseEvent onCompleted(True)
                            Else
                                m_searchResult.TotalResults = 0
                                m_searchResult.ItemsPerPage = 0
                                RaiseEvent onFoundResult(m_searchResult)
                                RaiseEvent onCompleted(False)
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception in the fallback is reported as an empty result that has no
                        ' more pages.
                        m_searchResult.TotalResults = 0
                        m_searchResult.ItemsPerPage = 0
                        RaiseEvent onFoundResult(m_searchResult)
                        RaiseEvent onCompleted(False)
                    End Try


                Case enumSearchMusicType.Artist
                    ' The artist branch always requests and parses XML, independent of
                    ' m_lastfmFormat.
                    Dim url As String = BuildUrl.LastFM("artist.gettoptracks", String.Format("artist={0}&page={1}", Uri.EscapeDataString(m_keyword), m_searchResult.CurrentPage), 10)
                    Dim xmlStream As Stream = Utils.GetStreamFromString(EasyHttp.Get(url).Html)

                    ' Leaving here, or at the exit for a missing track list below, raises no
                    ' onCompleted for this search.
                    If xmlStream Is Nothing Then Exit Sub

                    Dim xmlDoc As New XmlDocument
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(xmlStream)
                    Dim topTracksNode = xmlDoc.SelectSingleNode("/lfm/toptracks")

                    ' If the response has no toptracks element, the search completes with no more
                    ' results and no tracks.
                    If topTracksNode Is Nothing Then
                        RaiseEvent onCompleted(False)
                        Exit Sub
                    End If

                    ' For this method, the totals are attributes on the toptracks element rather
                    ' than child elements.
                    m_searchResult.TotalResults = Utils.GetXMLNodeAttributeValue(topTracksNode, "total", 0)
                    m_searchResult.ItemsPerPage = Utils.GetXMLNodeAttributeValue(topTracksNode, "perPage", CountPerPage)
                    If m_searchResult.TotalResults = 0 Then
                        ' Same guess as in the track search: a zero total becomes 99 so paging
                        ' stays possible.
                        m_searchResult.TotalResults = 99 '猜测戳可以翻页
                    End If
                    RaiseEvent onFoundResult(m_searchResult)

                    Dim tracksNode = topTracksNode.SelectNodes("track")

                    If tracksNode Is Nothing Then Exit Sub
                    ' Counts the detail downloads started below, which is one per track node.
                    m_currentItemsCount = tracksNode.Count

                    Dim tracks() As TrackItem = Nothing
                    Dim i As Integer = 0
                    For Each node As XmlNode In tracksNode
                        ReDim Preserve tracks(i)
                        tracks(i) = New TrackItem
                        With tracks(i)
                            .TrackName = Utils.GetXMLNodeInnerText(node, "name", "")
                            .PlayCount = Utils.GetXMLNodeInnerText(node, "playcount", "0")
                            .URL = Utils.GetXMLNodeInnerText(node, "url", "")
                            .ImageUrl = Utils.GetTrackImageURL(node)
                            .Listeners = Utils.GetXMLNodeInnerText(node, "listeners", "0")
                            .TrackID = Utils.GetXMLNodeInnerText(node, "mbid", "")
                            .GUID = Guid.NewGuid.ToString
                            ' The XmlNode indexer returns the first child element named "artist",
                            ' or Nothing if there is none.
                            Dim artistNode = node("artist")
                            If artistNode IsNot Nothing Then
                                .ArtistID = Utils.GetXMLNodeInnerText(artistNode, "mbid", "")
                                .ArtistName = Utils.GetXMLNodeInnerText(artistNode, "name", "")
                                .ArtistUrl = Utils.GetXMLNodeInnerText(artistNode, "url", "")
                            End If
                        End With
                        ' The artist fields set above are overwritten by fillTrackDetailsInfo when
                        ' the track.getInfo response arrives.
                        getTrackDetailsInfo(tracks(i))
                        i += 1
                    Next
                ' Album and any other type do nothing, so no event at all is raised for such a
                ' search.
                Case enumSearchMusicType.Album
                Case Else
            End Select
        Catch ex As Exception
            ' Errors reaching this catch raise onError but not onCompleted.
            Logger.Log.e(ex)
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Queries track.getInfo by mbid when the track has one, otherwise by artist and track name.
    ''' For example, artist "A B" and track "C" with no mbid give "artist=A%20B&amp;track=C". The
    ''' same TrackItem travels as the download's UserState, so the callback fills in the object that
    ''' findTracks already holds.
    ''' </summary>
    Private Shared Sub getTrackDetailsInfo(ByRef track As TrackItem)
        Try
            Dim lastFmUrl As String = String.Format("artist={0}&track={1}", Uri.EscapeDataString(track.ArtistName), Uri.EscapeDataString(track.TrackName))
            If Not String.IsNullOrEmpty(track.TrackID) Then
                lastFmUrl = "mbid=" & track.TrackID
            End If

            Dim url As String = BuildUrl.LastFM("track.getInfo", lastFmUrl, 1)

            Dim wc As WebClient = New XWebClient
            AddHandler wc.DownloadStringCompleted, AddressOf fillTrackDetailsInfo
            ' UTF-8 decoding keeps non-ASCII artist and track names intact in the response.
            wc.Encoding = Encoding.UTF8
            wc.DownloadStringAsync(New Uri(url), track)
        Catch ex As Exception
            Logger.Log.e(ex)
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Completion handler for each detail download. The first Try fills the track and raises it.
    ''' The separate second Try always counts the download off, so that a failed or unparsable
    ''' response still lets the page reach onCompleted.
    ''' </summary>
    Private Shared Sub fillTrackDetailsInfo(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.XmlResolver = Nothing
            ' Reading e.Result throws when the download failed. The catch reports onError and
            ' execution continues to the counting block.
            xmlDoc.Load(Utils.GetStreamFromString(e.Result))
            Dim track As TrackItem = e.UserState
            Dim trackNode = xmlDoc.SelectSingleNode("/lfm/track")
            track.Duration = Utils.GetXMLNodeInnerText(trackNode, "duration", 0)

            ' Durations above 1000 are treated as milliseconds. For example, 215000 becomes 215
            ' seconds, while 900 is kept as it is.
            If track.Duration > 0 AndAlso track.Duration > 1000 Then
                track.Duration /= 1000
            End If
            track.PlayCount = Utils.GetXMLNodeInnerText(trackNode, "playcount", 0)

            Dim artistNode = trackNode.SelectSingleNode("artist")
            track.ArtistName = Utils.GetXMLNodeInnerText(artistNode, "name", "")
            track.ArtistID = Utils.GetXMLNodeInnerText(artistNode, "mbid", "")
            track.ArtistUrl = Utils.GetXMLNodeInnerText(artistNode, "url", "")

            Dim albumNode = trackNode.SelectSingleNode("album ")
            track.AlbumName = Utils.GetXMLNodeInnerText(albumNode, "title", "")
            track.AlbumID = Utils.GetXMLNodeInnerText(albumNode, "mbid", "")
            track.AlbumUrl = Utils.GetXMLNodeInnerText(albumNode, "url", "")
            track.AlbumImageUrl = Utils.GetTrackImageURL(albumNode)

            ' Each track is raised on its own as a one-element array once its details are known.
            RaiseEvent onFoundTracks(New TrackItem() {track})
        Catch ex As Exception
            Logger.Log.e(ex)
            RaiseEvent onError(ex.Message)
        End Try

        Try
            m_currentItemsCount -= 1

            ' The last completion decides whether more pages exist. For example, TotalResults 45
            ' with 10 per page gives 45 > 40 on page 4, which means more pages, and 45 > 50 fails
            ' on page 5.
            If m_currentItemsCount <= 0 Then
                Dim hasMoreContent As Boolean = False
                If m_searchResult.TotalResults > m_searchResult.ItemsPerPage * m_searchResult.CurrentPage Then
                    hasMoreContent = True
                End If

                RaiseEvent onCompleted(hasMoreContent)
            End If

        Catch ex As Exception
            Logger.Log.e(ex)
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the token's ToString, or defaultValue when the object is Nothing, the key is blank
    ''' or the key is absent. For a nested object token the result is its JSON text.
    ''' </summary>
    Private Shared Function GetJsonNodeInnerText(json As JObject, key As String, Optional defaultValue As String = "") As String
        If json IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(key) Then
            Dim t As JToken = json(key)
            If t IsNot Nothing Then
                Return t.ToString
            End If
        End If

        Return defaultValue
    End Function

    ''' <summary>
    ''' Keys the cache on the text "artist-track-duration". The same song with a different duration
    ''' therefore maps to a different entry.
    ''' </summary>
    Private Shared Function GetYouTubeCacheEntryKey(artistName As String, trackName As String, duration As Integer) As String
        Return Utils.MD5(String.Format("{0}-{1}-{2}", artistName, trackName, duration), 32)
    End Function

    Private Shared Sub AddYouTubeCacheEntry(artistName As String, trackName As String, duration As Integer, entry As YouTubeMusicEntry)
        If m_cacheEntry Is Nothing Then
            m_cacheEntry = New Dictionary(Of String, YouTubeMusicEntry)
        End If

        Dim key = GetYouTubeCacheEntryKey(artistName, trackName, duration)
        ' The first entry stored for a key wins. Later adds for the same key are ignored.
        If Not m_cacheEntry.ContainsKey(key) Then
            m_cacheEntry.Add(key, entry)
        End If
    End Sub

    Private Shared Function GetYouTubeCacheEntry(artistName As String, trackName As String, duration As Integer) As YouTubeMusicEntry
        If m_cacheEntry Is Nothing Then
            m_cacheEntry = New Dictionary(Of String, YouTubeMusicEntry)
        End If

        Dim key = GetYouTubeCacheEntryKey(artistName, trackName, duration)
        If m_cacheEntry.ContainsKey(key) Then
            Return m_cacheEntry(key)
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region " Public methods "

    Public Shared Function GetPlayableEntry(artistName As String, trackName As String, duration As Integer, Optional TimeOut As Integer = 10000) As YouTubeMusicEntry
        Return GetPlayableEntry(New TrackItem With {.TrackName = trackName, .ArtistName = artistName, .Duration = duration}, TimeOut)
    End Function

    ''' <summary>
    ''' Resolution order: first the in-memory cache; then a YouTubePageUrl already on the track,
    ''' which becomes an entry holding only Url and is not cached; finally a helper search whose
    ''' first entry is cached and whose page URL is stored on the track. Returns Nothing when
    ''' nothing matches or an exception occurs.
    ''' </summary>
    Public Shared Function GetPlayableEntry(track As TrackItem, Optional TimeOut As Integer = 10000) As YouTubeMusicEntry
        Try
            Dim entry As YouTubeMusicEntry = GetYouTubeCacheEntry(track.ArtistName, track.TrackName, track.Duration)

            If entry Is Nothing Then
                If String.IsNullOrWhiteSpace(track.YouTubePageUrl) Then
                    Dim provider = New YoutubeVideoEntriesProvider2()

                    Dim entries = provider.GetEntries(track, TimeOut)
                    ' Every entry found is kept on the track, even though only the first one is
                    ' returned.
                    track.YouTubeEntries = entries

                    If entries IsNot Nothing AndAlso entries.Length > 0 Then
                        ' The helper provider shuffles one random entry into position 0. The
                        ' chosen entry is therefore a random audio format of the top search hit.
                        entry = entries(0)
                        track.YouTubePageUrl = entry.Url
                        AddYouTubeCacheEntry(track.ArtistName, track.TrackName, track.Duration, entry)
                    End If
                Else
                    entry = New YouTubeMusicEntry With {.Url = track.YouTubePageUrl}
                End If
            End If

            If entry IsNot Nothing Then
                Logger.Log.i(String.Format("Matched => [ArtistName: {0}, TrackName: {1}, Duration: {2}] => [Title: {3}, Duration: {4}, Url: {5}]",
                                           track.ArtistName, track.TrackName, track.Duration, entry.Title, entry.Duration, entry.Url, entry))

                Return entry
            End If

        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        ' Reached both when no entry was found and after an exception.
        Logger.Log.w(String.Format("Does not match => [ArtistName: {0}, TrackName: {1}, Duration: {2}] => []",
                                   track.ArtistName, track.TrackName, track.Duration))

        Return Nothing
    End Function

    Public Shared Sub Start(Keyword As String)
        Start(Keyword, enumSearchMusicType.Track, False)
    End Sub

    Public Shared Sub Start(Keyword As String, SearchType As enumSearchMusicType)
        Start(Keyword, SearchType, False)
    End Sub

    ''' <summary>
    ''' Keyword and type are stored before validation. An empty keyword only raises onError.
    ''' LoadMore False discards the previous result, and LoadMore True still starts fresh if the
    ''' keyword changed, because findTracks compares keywords.
    ''' </summary>
    Public Shared Sub Start(Keyword As String, SearchType As enumSearchMusicType, LoadMore As Boolean)
        Try
            m_keyword = Keyword
            m_currentSearchType = SearchType

            If String.IsNullOrEmpty(m_keyword) Then
                RaiseEvent onError("Keyword is null")
            Else
                If Not LoadMore Then
                    m_searchResult = Nothing
                End If

                ' The field is overwritten on each call, so Stop can reach only the most recently
                ' started thread.
                m_seachThread = New Thread(AddressOf findTracks)
                m_seachThread.Start()
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Aborts only the search thread. Detail downloads that have already started keep running and
    ''' still raise events. The abort passes through findTracks' catch blocks, which can log it and
    ''' raise onError before it propagates.
    ''' </summary>
    Public Shared Sub [Stop]()
        Try
            If m_seachThread IsNot Nothing AndAlso m_seachThread.IsAlive Then
                m_seachThread.Abort()
            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Shared Function GetImage(Track As TrackItem) As Drawing.Image
        Return GetImage(Track.ImageUrl)
    End Function

    ''' <summary>
    ''' Caches each image under the MD5 of its URL plus ".jpg" in the search image directory, and
    ''' reuses that file on later calls. A blank URL or any failure returns the default radio
    ''' station image. A bitmap loaded with FromFile keeps its file locked while the image is alive.
    ''' </summary>
    Public Shared Function GetImage(ImageUrl As String) As Drawing.Image
        Try
            If Not String.IsNullOrWhiteSpace(ImageUrl) Then
                Dim fileName As String = Utils.MD5(ImageUrl, 32)
                Dim filePath As String = IO.Path.Combine(Config.SearchImageCacheDir, fileName & ".jpg")
                If System.IO.File.Exists(filePath) Then
                    Return CType(System.Drawing.Bitmap.FromFile(filePath), System.Drawing.Bitmap)
                End If
                Dim client As New XWebClient
                ' The download writes straight to the cache path, so a later call loads the file
                ' instead of downloading again.
                client.DownloadFile(ImageUrl, filePath)
                If IO.File.Exists(filePath) Then
                    Return CType(System.Drawing.Bitmap.FromFile(filePath), System.Drawing.Bitmap)
                End If
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return My.Resources.default_radio_station
    End Function

    ''' <summary>
    ''' Deletes cached .jpg files whose FileDateTime is more than 30 days old (2,592,000 seconds).
    ''' Each file's errors are swallowed, so a locked file is skipped and left for a later run.
    ''' </summary>
    Private Shared Sub CleanCachedImages()
        If Directory.Exists(Config.SearchImageCacheDir) Then
            Try
                Dim files() As String = Directory.GetFiles(Config.SearchImageCacheDir)
                For Each filePath In files
                    If filePath.EndsWith(".jpg") Then
                        Try
                            Dim date1 As DateTime = FileDateTime(filePath)
                            If (DateTime.Now - date1).TotalSeconds > 30 * 24 * 60 * 60 Then
                                File.Delete(filePath)
                            End If
                        Catch
                        End Try
                    End If
                Next
            Catch

            End Try
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Runs once, before the first use of Music, so cleanup runs in parallel with the first
    ''' searches and image loads.
    ''' </summary>
    Shared Sub New()
        m_cleanThread = New Thread(AddressOf CleanCachedImages)
        m_cleanThread.Start()
    End Sub

    ''' <summary>
    ''' Searches YouTube by running the external helper executable and reading its JSON dump of the
    ''' top hit. The shared constructor updates the helper once per process before the first search.
    ''' </summary>
    Friend Class YoutubeVideoEntriesProvider2
        Shared Sub New()
            MusicDownloader.YTHelper.Update()
        End Sub

        Public Function GetEntries(trackName As String, Optional artistName As String = "") As YouTubeMusicEntry()
            Dim track = New TrackItem() With {.TrackName = trackName, .ArtistName = artistName}

            Return GetEntries(track, 1000)
        End Function

        Public Function GetEntries(track As TrackItem, TimeOut As Integer) As YouTubeMusicEntry()
            Try
                'e.g: yt-dlp.exe ytsearch:"いえやす - 運泥加珊" --dump-json
                Dim strOutput = Utils.GetProcessOutput(MusicDownloader.YTHelper.YouTubeDLFile, String.Format("ytsearch:""{0} - {1}"" --dump-json", EscapeSearchTerm(track.ArtistName), EscapeSearchTerm(track.TrackName)), Nothing)
                Return ParseSearchResultPage(track, strOutput)
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Strips double quotes and backslashes so a term cannot end the quoted search argument
        ''' early.
        ''' </summary>
        Private Shared Function EscapeSearchTerm(value As String) As String
            If String.IsNullOrEmpty(value) Then Return value
            Return value.Replace("""", "").Replace("\", "")
        End Function

        ''' <summary>
        ''' Turns the helper's single-video JSON into one entry per audio-only format. Every entry
        ''' shares the video's metadata and has its own PlaybackUrl.
        ''' </summary>
        Private Function ParseSearchResultPage(track As TrackItem, jsonContent As String) As YouTubeMusicEntry()
            Dim entries As New List(Of YouTubeMusicEntry)()

            '清除掉下载完多余的文字干扰
            If jsonContent.Contains("WARNING:") Then
                ' Everything from the last "WARNING:" onward is dropped before parsing.
                jsonContent = jsonContent.Substring(0, jsonContent.LastIndexOf("WARNING:"))
            End If

            Logger.Log.i(jsonContent)

            Dim videoAllInfo = JObject.Parse(jsonContent)
            Dim reqFormats = CType(videoAllInfo("requested_formats"), JArray)
            Dim formats = CType(videoAllInfo("formats"), JArray)

            ' Requested formats are scanned before the full format list, so their entries come
            ' first before the shuffle.
            GetUrlFromFormats(videoAllInfo, reqFormats, entries)
            GetUrlFromFormats(videoAllInfo, formats, entries)

            'Study some random result in here
            If entries.Count > 1 Then
                ' r ranges from 0 to Count-1. When r is 0 the order is kept; otherwise entry r
                ' swaps with entry 0. For example, with 4 entries and r = 2 the order becomes
                ' 2,1,0,3.
                Dim r = New Random().Next(0, entries.Count)
                If r > 0 Then
                    Dim temp = entries(0)
                    entries(0) = entries(r)
                    entries(r) = temp
                End If
            End If

            Return entries.ToArray()
        End Function

        Private Function GetContentTest()
            Return File.ReadAllText(IO.Path.Combine(Application.StartupPath, "TestContent1.txt"), Encoding.ASCII)
        End Function

        Private Sub GetUrlFromFormats(videoInfo As JObject, formatItems As JArray, ByRef entries As List(Of YouTubeMusicEntry))
            If IsNothing(formatItems) = False Then
                For Each f As JObject In formatItems
                    Dim format As String = f("format")
                    If format IsNot Nothing AndAlso format.Contains("audio only") AndAlso Not format.Contains("+") Then
                        ' Supports parsing only audio-only formats without any video,
                        ' so we capture something like "(audio only, 48000Hz)"
                        Dim url = f("url")
                        If url IsNot Nothing Then
                            Try
                                ' An entry that fails to build, such as one whose duration cannot
                                ' convert to Integer, is logged and skipped, and the loop carries
                                ' on.
                                Dim tmp = CreateEnty(videoInfo)
                                tmp.PlaybackUrl = url
                                entries.Add(tmp)
                            Catch ex As Exception
                                Logger.Log.e(ex)
                            End Try
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' ChannelTitle receives the channel id, not a display name. The thumbnail read from the
        ''' JSON is replaced by a default.jpg URL built from the video id.
        ''' </summary>
        Private Function CreateEnty(videoInfo As JObject)
            Dim entry As New YouTubeMusicEntry()
            entry.VideoID = CType(videoInfo("id"), String)
            entry.Title = CType(videoInfo("title"), String)
            entry.Url = CType(videoInfo("webpage_url"), String)
            entry.Duration = CType(videoInfo("duration"), Integer)
            entry.Description = CType(videoInfo("description"), String)
            entry.ChannelTitle = CType(videoInfo("channel_id"), String)
            entry.Thumbnail = CType(videoInfo("thumbnail"), String)
            entry.Thumbnail = String.Format("https://i.ytimg.com/vi/{0}/default.jpg", videoInfo("id"))
            Return entry
        End Function
    End Class

    ''' <summary>
    ''' Searches the YouTube Data API for up to 20 videos and ranks them against the track. One
    ''' GetEntries call resets and then uses the instance's exclude set, normalized title and result
    ''' lists, so an instance serves one call at a time.
    ''' </summary>
    Friend Class YoutubeVideoEntriesProvider
        Private Function BuildRequestUrl(artistName As String, trackName As String) As String
            ' Each part is escaped on its own and joined with " - ". A blank artist gives only the
            ' escaped track name; for example, "Song A" becomes "Song%20A".
            Dim query = Uri.EscapeDataString(artistName) & " - " & Uri.EscapeDataString(trackName)

            If String.IsNullOrWhiteSpace(artistName) Then
                query = Uri.EscapeDataString(trackName)
            End If

            Return String.Format("https://www.googleapis.com/youtube/v3/search?part=snippet&videoCategoryId=10&maxResults=20&type=video&q={0}&key={1}", query, apiKay)
        End Function

        Private Function BuildRequestUrl(track As TrackItem) As String
            Return BuildRequestUrl(track.ArtistName, track.TrackName)
        End Function

        Public Sub New()
            m_regexTitleYear = New Regex(TitleYear, RegexOptions.Compiled)
            m_RegexTitleTrustedWords = New Regex(TitleTrustedWords, RegexOptions.Compiled)
            m_excludes = New HashSet(Of String)()
            m_suitableEntries = New List(Of YouTubeMusicEntry)()
            m_notsuitableEntries = New List(Of YouTubeMusicEntry)()
            m_levenstein = New SimMetricsMetricUtilities.Levenstein()
            apiKay = YouTubeApiKey.GetApiKey()
        End Sub

        Public Function GetEntries(trackName As String, Optional artistName As String = "") As YouTubeMusicEntry()
            Dim track = New TrackItem() With {.TrackName = trackName, .ArtistName = artistName}

            Return GetEntries(track, 10000)
        End Function

        ''' <summary>
        ''' ProcessOriginalTrackTitle has to run before ParseSearchResultPage, because it fills
        ''' m_excludes and m_originalTrackTitle, which the scoring reads. TimeOut applies only to
        ''' this search request; the duration lookup goes through EasyHttp.
        ''' </summary>
        Public Function GetEntries(track As TrackItem, TimeOut As Integer) As YouTubeMusicEntry()
            Try
                m_suitableEntries.Clear()
                m_notsuitableEntries.Clear()

                Dim request As HttpWebRequest = HttpWebRequest.Create(BuildRequestUrl(track))
                request.Method = "Get"
                request.Timeout = TimeOut

                'In fact, ContentLength is -1.
                Dim stream = CType(request.GetResponse(), HttpWebResponse).GetResponseStream()
                Dim content = Utils.GetStringFromStream(stream)

                ProcessOriginalTrackTitle(track)
                Return ParseSearchResultPage(track, content)
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try

            Return Nothing
        End Function

        Private m_regexTitleYear As Regex = Nothing
        Private m_RegexTitleTrustedWords As Regex = Nothing

        ''' <summary>
        ''' Normalized "artist track" text that each processed video title is compared with.
        ''' </summary>
        Private m_originalTrackTitle As String = String.Empty
        ''' <summary>
        ''' Years found in the artist and track text. ProcessTitle keeps them in both the original
        ''' and the video titles, so a matching year adds to the similarity.
        ''' </summary>
        Private m_excludes As HashSet(Of String) = Nothing
        Private m_suitableEntries As List(Of YouTubeMusicEntry) = Nothing
        Private m_notsuitableEntries As List(Of YouTubeMusicEntry) = Nothing

        Private m_levenstein As SimMetricsApi.AbstractStringMetric = Nothing

        Private apiKay As String = ""

        ''' <summary>
        ''' Case-insensitively replaces trusted words, years and runs of non-word characters or
        ''' underscores with a space, except for matches listed in leaveThisStrings. It then trims
        ''' the result and collapses repeated whitespace. For example, "artist - song (official)
        ''' 2013" with excludes {"2013"} becomes "artist song 2013". On an exception the input is
        ''' returned unchanged.
        ''' </summary>
        Private Function ProcessTitle(title As String, Optional leaveThisStrings As HashSet(Of String) = Nothing) As String
            Try
                ' Remove leading and trailing bad symbols

                Dim toRemove As String = "(original)|(lyrics)|(official)|(translation)|(album\s*version)|(19|20)[\d]{2}|([\W_]+)"
                Dim regex = New Regex(toRemove, RegexOptions.Compiled Or RegexOptions.IgnoreCase)
                Dim replaceSymbolsByWhitespaces = New Regex("\s{2,}", RegexOptions.Compiled)

                Dim dirtyOldTitle = regex.Replace(title, Function(match)
                                                             If leaveThisStrings.Contains(match.Value) Then
                                                                 Return match.Value
                                                             Else
                                                                 Return " "
                                                             End If
                                                         End Function)
                Dim dirtyNewTitle = dirtyOldTitle.Trim()

                Dim cleaned = replaceSymbolsByWhitespaces.Replace(dirtyNewTitle, Function(match)
                                                                                     Return " "
                                                                                 End Function)

                Return cleaned
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
            Return title
        End Function

        Private Sub ProcessOriginalTrackTitle(track As TrackItem)
            Try
                m_excludes.Clear()
                ' Lowercased with the invariant culture, the same way video titles are lowercased
                ' before comparison.
                Dim combination = (track.ArtistName & " " & track.TrackName).ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Dim matched As MatchCollection = m_regexTitleYear.Matches(combination)

                For Each match As Match In matched
                    m_excludes.Add(match.Value)
                Next

                m_originalTrackTitle = ProcessTitle(combination, m_excludes)
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds up the digits before H, M and S. For example, "PT1H2M3S" gives 3600+120+3 = 3723
        ''' seconds. Missing parts add nothing, and a failure returns 0.
        ''' </summary>
        Private Function ParseYouTubeDuration(duration As String) As Integer
            Try
                Dim H As String = Utils.RegexGet(Utils.RegexGet(duration, "\d+H", True), "\d+", True)
                Dim M As String = Utils.RegexGet(Utils.RegexGet(duration, "\d+M", True), "\d+", True)

                Dim S As String = Utils.RegexGet(Utils.RegexGet(duration, "\d+S", True), "\d+", True)
                Dim sum As Integer = 0

                If Not String.IsNullOrEmpty(H) AndAlso IsNumeric(H) Then sum += CDbl(H) * 3600
                If Not String.IsNullOrEmpty(M) AndAlso IsNumeric(M) Then sum += CDbl(M) * 60
                If Not String.IsNullOrEmpty(S) AndAlso IsNumeric(S) Then sum += CDbl(S)

                Return sum
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Builds one entry per search item with SearchResultIndex in API order, then fetches all
        ''' durations in one videos request. Each entry is scored and split into two groups:
        ''' suitable (title similarity &gt; 0.5 and duration difference &lt; 60 s) and the rest.
        ''' Each group is sorted separately, and the suitable group is returned first.
        ''' </summary>
        Private Function ParseSearchResultPage(track As TrackItem, jsonContent As String) As YouTubeMusicEntry()
            Try
                Dim videosAllInfo = JObject.Parse(jsonContent)
                Dim pageInfo = CType(videosAllInfo("pageInfo"), JObject)
                Dim videoListInfo = CType(videosAllInfo("items"), JArray)

                Dim entries As ArrayList = New ArrayList()
                Dim videoIds As StringBuilder = New StringBuilder()
                Dim index = 0

                'Get video ids
                For Each videoInfo As JObject In videoListInfo
                    Dim vsn = CType(videoInfo("snippet"), JObject)
                    Dim currentVideoId As String = videoInfo("id")("videoId")
                    Dim videoPageUrl As String = $"https://www.youtube.com/watch?v={currentVideoId}"
                    Dim title As String = vsn("title")
                    Dim channelTitle As String = vsn("channelTitle")
                    Dim thumbUrl = $"https://i.ytimg.com/vi/{currentVideoId}/default.jpg"

                    Dim entry = New YouTubeMusicEntry With {
                        .SearchResultIndex = index,
                        .VideoID = currentVideoId,
                        .Title = title,
                        .Url = videoPageUrl,
                        .Thumbnail = thumbUrl,
                        .ChannelTitle = channelTitle
                        }
                    entries.Add(entry)
                    videoIds.Append(currentVideoId + ",")
                    index += 1
                Next

                'Get video play duration
                Dim idString = videoIds.ToString().Trim(",")
                Dim request As String = "https://www.googleapis.com/youtube/v3/videos?id=" & idString & "&part=contentDetails&key=" & apiKay
                Dim videoDetailsAllInfo = JObject.Parse(EasyHttp.Get(request).Html)
                Dim videoDetailsListInfo = CType(videoDetailsAllInfo("items"), JArray)
                For Each detailInfo As JObject In videoDetailsListInfo
                    Dim videoId As String = detailInfo("id")
                    Dim videoDuration As String = ParseYouTubeDuration(detailInfo("contentDetails")("duration"))
                    For Each entry As YouTubeMusicEntry In entries
                        If entry.VideoID = videoId Then
                            entry.Duration = videoDuration

                            Dim titleLower As String = entry.Title.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                            Dim hasTrustedWords As Boolean = m_RegexTitleTrustedWords.IsMatch(titleLower)

                            Dim processedTitle As String = ProcessTitle(titleLower, m_excludes)
                            Dim titleSimilarity As Double = m_levenstein.GetSimilarity(processedTitle, m_originalTrackTitle)

                            ' For example, track 215 s against video 250 s gives 35, which is
                            ' under 60. A track duration of 0 forces the difference to 0, so
                            ' duration then never excludes an entry.
                            Dim durationDifference As Integer = Math.Round(Math.Abs(track.Duration - entry.Duration))
                            If track.Duration = 0 Then durationDifference = 0

                            entry.TitleSimilarity = titleSimilarity
                            entry.DurationDifference = durationDifference
                            entry.HasTrustedWords = hasTrustedWords

                            If titleSimilarity > 0.5 AndAlso durationDifference < 60 Then
                                m_suitableEntries.Add(entry)
                            Else
                                m_notsuitableEntries.Add(entry)
                            End If
                            ' Video ids are distinct, so the search stops at the first entry with
                            ' this id.
                            Exit For
                        End If
                    Next
                Next

                ' Each comparer normalizes search relevance by the size of the group it sorts.
                Dim videoComparer = New YoutubeVideoEntryComparer(m_suitableEntries.Count)
                m_suitableEntries.Sort(videoComparer)

                videoComparer = New YoutubeVideoEntryComparer(m_notsuitableEntries.Count)
                m_notsuitableEntries.Sort(videoComparer)

                m_suitableEntries.AddRange(m_notsuitableEntries)

                Return m_suitableEntries.ToArray()
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try

            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Orders entries by a weighted score, highest first, and stores each computed score on the
    ''' entry's Score property.
    ''' </summary>
    Friend Class YoutubeVideoEntryComparer
        Implements IComparer(Of YouTubeMusicEntry)

        Private Const TitleSimilarityThreshold = 0.5
        Private Const DurationDifferenceThreshold As Long = 60
        ''' <summary>
        ''' Scores that differ by no more than this are treated as equal.
        ''' </summary>
        Private Const TotalSimilarityEpsilon = 0.05

        ''' <summary>
        ''' The five weights add up to 1.0. CanBuyContent is always multiplied by 1, so it adds a
        ''' constant 0.1 to every score and never changes the order.
        ''' </summary>
        Private Const TitleSimilarityWeight = 0.4
        Private Const DurationSimilarityWeight = 0.1
        Private Const CanBuyContentWeight = 0.1
        Private Const SearchRelevanceWeight = 0.2
        Private Const HasTrustedWordsWeight = 0.2

        Private m_entriesCount As Integer = 0

        Public Sub New(entriesCount As Integer)
            m_entriesCount = entriesCount
        End Sub

        ''' <summary>
        ''' Example: first has title 0.8, a 15 s difference, index 0 of 5 and a trusted word, giving
        ''' 0.32+0.075+0.1+0.2+0.2 = 0.895. Second has title 0.9, no difference, index 2 of 5 and no
        ''' trusted word, giving 0.36+0.1+0.1+0.1+0 = 0.66. They differ by more than 0.05, so first
        ''' sorts before second and Compare returns -1.
        ''' </summary>
        Public Function Compare(first As YouTubeMusicEntry, second As YouTubeMusicEntry) As Integer Implements IComparer(Of YouTubeMusicEntry).Compare
            Dim firstTitleSimilarity As Double = GetTitleSimilarity(first)
            Dim firstDurationSimilarity As Double = GetDurationSimilarity(first)
            Dim firstSimilarity As Double = GetSearchRelevance(first)
            Dim firstHasTrustedWords As Double = GetHasTrustedWords(first)

            Dim firstTotalSimilarity As Double = TitleSimilarityWeight * firstTitleSimilarity +
                DurationSimilarityWeight * firstDurationSimilarity +
                CanBuyContentWeight * 1 +
                SearchRelevanceWeight * firstSimilarity +
                HasTrustedWordsWeight * firstHasTrustedWords
            first.Score = firstTotalSimilarity

            Dim secondTitleSimilarity As Double = GetTitleSimilarity(second)
            Dim secondDurationSimilarity As Double = GetDurationSimilarity(second)
            Dim secondSimilarity As Double = GetSearchRelevance(second)
            Dim secondHasTrustedWords As Double = GetHasTrustedWords(second)

            Dim secondTotalSimilarity As Double = TitleSimilarityWeight * secondTitleSimilarity +
                DurationSimilarityWeight * secondDurationSimilarity +
                CanBuyContentWeight * 1 +
                SearchRelevanceWeight * secondSimilarity +
                HasTrustedWordsWeight * secondHasTrustedWords
            second.Score = secondTotalSimilarity

            If IsInEpsilonNeighborhood(firstTotalSimilarity, secondTotalSimilarity, TotalSimilarityEpsilon) Then
                Return 0
            ElseIf firstTotalSimilarity > secondTotalSimilarity Then
                Return -1
            Else
                Return 1
            End If
        End Function

        ' y
        ' ^     x
        'e|
        ' | x    y
        '-+----------> x
        ' |e
        Private Shared Function IsInEpsilonNeighborhood(x As Double, y As Double, epsilon As Double) As Boolean
            ' Inclusive: a difference of exactly epsilon counts as a tie.
            Return Math.Abs(x - y) <= epsilon
        End Function

        Private Function GetTitleSimilarity(entry As YouTubeMusicEntry) As Double
            ' from 0.0 to 1.0
            Return entry.TitleSimilarity
        End Function

        Private Function GetDurationSimilarity(entry As YouTubeMusicEntry) As Double
            ' from 0.0 to 1.0
            Dim durationDifferenceDividedByThreshold As Double = entry.DurationDifference / DurationDifferenceThreshold
            If durationDifferenceDividedByThreshold > 1.0 Then
                durationDifferenceDividedByThreshold = 1.0
            End If

            Return 1.0 - durationDifferenceDividedByThreshold
        End Function

        Private Function GetSearchRelevance(entry As YouTubeMusicEntry) As Double
            ' from 0.0 to 1.0
            Dim similarity As Double = entry.SearchResultIndex / (m_entriesCount - 1)
            Return 1.0 - similarity
        End Function

        Private Function GetHasTrustedWords(entry As YouTubeMusicEntry) As Double
            If entry.HasTrustedWords Then
                Return 1.0
            Else
                Return 0.0
            End If
        End Function
    End Class

End Class
