' Loads localized genre, language and country lists from bundled XML resources, and scrapes paged
' radio-station search results from downloaded HTML. GetList does the XML work for all three list
' types, and GetGenreList, GetLangList and GetCountryList copy its BaseInfo results into their own
' info types. Search builds a URL and downloads it, trying up to three times. It pulls the total
' count and station entries out with regular expressions. Pages with stations go into the
' RadioStation in-memory cache keyed by URL, which Search also reads to recover the total count
' for later pages.
Imports System.Xml
Imports Zenvitor.CommUtilities

Public Class RadioSearch

    ''' <summary>
    ''' A missing attribute gives an empty string, so callers can compare and assign the result
    ''' without null checks.
    ''' </summary>
    Private Shared Function GetXMLAttribute(node As XmlNode, key As String) As String
        If node.Attributes(key) IsNot Nothing Then
            Return node.Attributes(key).Value
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Reads the bundled Radio{type}.xml, for example RadioGenre.xml with nodes at /zenvitor/genre.
    ''' Returns an empty array if no node matches the language, and Nothing if loading or parsing
    ''' fails.
    ''' </summary>
    Private Shared Function GetList(type As enumResourceType, Optional Language As String = "English") As BaseInfo()
        Try
            Dim infoList As List(Of BaseInfo) = New List(Of BaseInfo)

            Dim xmlDocument As XmlDocument = New XmlDocument()
            Dim xmlFileName As String = String.Format("Radio{0}.xml", type.ToString())
            xmlDocument.Load(Utils.GetResource(xmlFileName))

            ' A blank or Nothing language falls back to english; the comparison below lowercases
            ' both sides, so "English" and "english" match alike.
            If String.IsNullOrWhiteSpace(Language) Then
                Language = "english"
            End If

            Dim listNodes As XmlNodeList = xmlDocument.SelectNodes("/zenvitor/" + type.ToString().ToLower())
            ' Only the first node whose langName matches is used (Exit For), and its culture
            ' attribute is copied onto every item it holds.
            For Each child As XmlNode In listNodes
                Dim sCulture As String = GetXMLAttribute(child, "culture")
                Dim sLangName As String = GetXMLAttribute(child, "langName")
                If sLangName.ToLower() = Language.ToLower() Then
                    Dim itemNodes As XmlNodeList = child.SelectNodes("item")
                    For Each item As XmlNode In itemNodes
                        Dim info = New BaseInfo()
                        info.Culture = sCulture
                        info.ID = GetXMLAttribute(item, "id")
                        info.Name = Utils.XMLDecode(GetXMLAttribute(item, "name"))
                        infoList.Add(info)
                    Next
                    Exit For
                End If
            Next

            Return infoList.ToArray()
        Catch ex As Exception
            Log.e(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each entry keeps ID, Name and Culture from GetList in XML item order; GetLangList and
    ''' GetCountryList below do the same copy for their own types.
    ''' </summary>
    Public Shared Function GetGenreList(Optional Language As String = "English") As GenreInfo()
        Dim genreList As BaseInfo() = GetList(enumResourceType.Genre, Language)

        Dim genreInfoList As List(Of GenreInfo) = New List(Of GenreInfo)
        For Each item As BaseInfo In genreList
            genreInfoList.Add(New GenreInfo() With {.ID = item.ID, .Name = item.Name, .Culture = item.Culture})
        Next
        Return genreInfoList.ToArray()
    End Function

    Public Shared Function GetLangList(Optional Language As String = "English") As LangInfo()
        Dim langList As BaseInfo() = GetList(enumResourceType.Language, Language)

        Dim langInfoList As List(Of LangInfo) = New List(Of LangInfo)
        For Each item As BaseInfo In langList
            langInfoList.Add(New LangInfo() With {.ID = item.ID, .Name = item.Name, .Culture = item.Culture})
        Next

        Return langInfoList.ToArray()
    End Function

    Public Shared Function GetCountryList(Optional Language As String = "English") As CountryInfo()
        Dim countryList As BaseInfo() = GetList(enumResourceType.Country, Language)

        Dim countryInfoList As List(Of CountryInfo) = New List(Of CountryInfo)
        For Each item As BaseInfo In countryList
            countryInfoList.Add(New CountryInfo() With {.ID = item.ID, .Name = item.Name, .Culture = item.Culture})
        Next

        Return countryInfoList.ToArray()
    End Function

    ''' <summary>
    ''' Search radio stations according to keyword, language and country
    ''' </summary>
    Public Shared Function Search(Keyword As String, Language As String, Country As String, Optional Page As Integer = 1) As RadioStation
        Try
            ' When all three filters are blank no request is made and Nothing is returned.
            If String.IsNullOrWhiteSpace(Keyword) AndAlso
                String.IsNullOrWhiteSpace(Language) AndAlso
                String.IsNullOrWhiteSpace(Country) Then
                Return Nothing
            End If

            ' Up to three attempts with the same arguments; a download exception or a blank page
            ' moves on to the next attempt, and the loop index itself is not used.
            For index As Integer = 0 To 2

                Dim Url As String = BuildUrl.GetSearchResults(Keyword, Language, Country, Page)

                Dim wc = New XWebClient() With {.Encoding = Text.Encoding.UTF8}

                Dim html As String = String.Empty

                Try
                    Log.i(String.Format("Search radio stations => Keyword: {0}, Language: {1}, Country: {2}, Page: {3}", Keyword, Language, Country, Page))
                    html = wc.DownloadString(Url)

                Catch ex As Exception
                    Log.i(String.Format("Search radio stations error: {0}", ex.ToString))
                    Continue For
                End Try

                If Not String.IsNullOrWhiteSpace(html) Then

                    Dim result As RadioStation = New RadioStation()
                    result.CurrentPage = Page

                    ' The pattern chain targets the digits between > and < that follow the
                    ' SearchResultsTotal marker.
                    Dim cntStr As String = Utils.RegexGet(html, {"SearchResultsTotal.*", ">\d+<", "\d+"}, True)
                    If Not String.IsNullOrWhiteSpace(cntStr) AndAlso IsNumeric(cntStr) Then
                        result.TotalCount = CType(cntStr, Integer)
                    Else
                        ' With no count on the page, the total comes from a cached page-1 result
                        ' for the same query, which exists only if page 1 was fetched earlier and
                        ' had stations; otherwise TotalCount stays 0.
                        Dim firstPageUrl = BuildUrl.GetSearchResults(Keyword, Language, Country, 1)
                        Dim firstPageStation = RadioStation.CacheGet(firstPageUrl)
                        If Not firstPageStation Is Nothing Then
                            result.TotalCount = firstPageStation.TotalCount
                        End If
                    End If

                    Dim stations As List(Of StationInfo) = New List(Of StationInfo)
                    ' Each lazily matched SearchResult div is one candidate station.
                    Dim resultItems As String() = Utils.RegexGetAll(html, "<div class=""SearchResult""[\s\S]+?</div>", True)
                    For Each resultItem As String In resultItems
                        Dim ListenNow As String = Utils.RegexGet(resultItem, "Listen\(.*?\)", True)
                        ' Quotes are stripped from the src match, leaving the bare image URL.
                        Dim sImageUrl As String = Utils.RegexGet(resultItem, {"<img src=['" & """].*?['" & """]", "['" & """].*?['" & """]"}, True). _
        Replace("""", "").Replace("'", "").Trim()

                        ' The quoted arguments of the Listen(...) call are read by position: ID,
                        ' name, then origin, and entries with fewer than three are skipped. For
                        ' example, Listen('123','Jazz &amp; Blues','Paris') gives ID 123, name
                        ' "Jazz & Blues" after HTML decoding, and From Paris.
                        Dim ListenNowMatch As String() = Utils.RegexGetAll(ListenNow, "'.*?'", True)
                        If Not ListenNowMatch Is Nothing AndAlso ListenNowMatch.Length >= 3 Then

                            Dim sID As String = ListenNowMatch(0).Replace("'", "").Trim()
                            Dim sName As String = Utils.DecodeJSString(Net.WebUtility.HtmlDecode(ListenNowMatch(1).Replace("'", "").Trim()))
                            Dim sFrom As String = Utils.DecodeJSString(ListenNowMatch(2).Replace("'", "").Trim())

                            Dim station As StationInfo = New StationInfo()
                            station.ID = sID
                            station.Name = sName
                            station.From = sFrom
                            station.Image = sImageUrl
                            ' Culture is the Language search argument, not a value read from the
                            ' page.
                            station.Culture = Language

                            stations.Add(station)

                        End If
                    Next

                    result.Items = stations.ToArray()

                    ' Only pages with stations are cached, so an empty page is refetched next
                    ' time; CacheSave keeps the first result stored for a URL.
                    If result.Items.Count() > 0 Then
                        RadioStation.CacheSave(Url, result)
                    End If

                    ' A non-blank page is returned even when it yields zero stations.
                    Return result
                Else
                    Continue For
                End If
            Next

        Catch ex As Exception
            Log.e(ex)
        End Try

        ' Reached after three failed attempts or any exception outside the inner download try.
        Return Nothing
    End Function

End Class
