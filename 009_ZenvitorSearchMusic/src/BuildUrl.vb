''' <summary>
''' Addresses of the web service calls, built on the addresses in Config.
''' </summary>
Friend Class BuildUrl

    ''' <summary>
    ''' A Last.fm API call answered in the service's default format (XML), e.g.
    ''' LastFM("track.getInfo", "mbid=...", 1).
    ''' </summary>
    Public Shared Function LastFM(method As String, query As String, limit As Integer) As String
        Return String.Format("{0}?method={1}&{2}&limit={3}&api_key={4}", Config.LastFMApiUrl, method, query, limit, Uri.EscapeDataString(Config.LastFMApiKey))
    End Function

    ''' <summary>
    ''' A Last.fm API call answered in the given format ("json" or "xml").
    ''' </summary>
    Public Shared Function LastFM(method As String, query As String, format As String, limit As Integer) As String
        Return LastFM(method, query, limit) & "&format=" & format
    End Function
End Class
