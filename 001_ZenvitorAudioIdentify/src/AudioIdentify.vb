' Identifies an audio file with the ACRCloud identify service and turns the first match into an
' ID3 tag, optionally with a cover image. GetTag drives the work. It gets a WAV file for the
' input, reads its bytes and has the native library build a fingerprint. It then posts a signed
' request for each configured key pair until one returns a match. The JSON helpers pull album,
' artist and genre text out of the response, and cover search URLs on iTunes, Spotify and Bing are
' tried in order until one yields a decodable image. Each successful identification raises a
' counter kept in several INI files and the registry, and reads take the largest stored value.
Imports System.Runtime.InteropServices
Imports System.Web
Imports Zenvitor.Utils.ID3
Imports Newtonsoft.Json.Linq

Public Class AudioIdentify

#Region "audio identify"

    ''' <summary>
    ''' The native call allocates the fingerprint itself, returns its length, and hands back the
    ''' buffer's address through the ByRef pointer; that memory belongs to the library and is
    ''' released with free_fingerprint.
    ''' </summary>
    Private Declare Function create_fingerprint Lib "acrcloud_extr_windows.dll" (pcm_buffer As Byte(), pcm_buffer_len As Integer, ByRef fps_buffer As IntPtr) As Integer
    Private Declare Sub free_fingerprint Lib "acrcloud_extr_windows.dll" (fps_buffer As IntPtr)

    ''' <summary>
    ''' Returns the fingerprint bytes, or Nothing when the buffer is null or empty, when the library
    ''' reports a length of zero or less, or when a call throws, in which case the exception is
    ''' logged.
    ''' </summary>
    Private Shared Function CreateFingerprint(pcmBuffer As Byte()) As Byte()
        Try

            Dim data_buffer As Byte() = Nothing
            If pcmBuffer Is Nothing OrElse pcmBuffer.Length <= 0 Then Return data_buffer

            Dim data_len As Integer
            Dim data_ptr As IntPtr = IntPtr.Zero
            data_len = create_fingerprint(pcmBuffer, pcmBuffer.Length, data_ptr)
            If data_len > 0 Then
                ReDim data_buffer(0 To data_len - 1)
                ' The bytes are copied into the managed array before the native buffer is freed,
                ' because freeing first would leave Marshal.Copy reading released memory. When
                ' data_len is zero or less, nothing is freed and data_buffer stays Nothing.
                Marshal.Copy(data_ptr, data_buffer, 0, data_len)
                free_fingerprint(data_ptr)
            End If

            Return data_buffer
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Walks the keys one level at a time from the root, so {"metadata", "music"} yields
    ''' json("metadata")("music"). A missing key gives Nothing at that step and returns at once.
    ''' Indexing into a token that has no children throws inside the late-bound Item call, and that
    ''' exception is swallowed, so it also yields Nothing.
    ''' </summary>
    Private Shared Function GetJsonObject(json As JObject, keys As String()) As Object
        Try
            Dim obj As Object = json
            Dim temp As String
            For Each temp In keys
                obj = obj.Item(temp)
                If obj Is Nothing Then
                    Return Nothing
                End If
            Next

            Return obj
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Flattens a token into text. A plain value is returned as is, an object gives the text of its
    ''' key member, and an array of objects gives each one's key member joined with commas, or only
    ''' the first when onlyFirstValue is set. A missing key, Nothing or any other token type yields
    ''' an empty string.
    ''' </summary>
    Private Shared Function GetJsonString(json As Object, key As String, Optional onlyFirstValue As Boolean = False) As String
        Try
            If json IsNot Nothing Then
                Select Case json.GetType().ToString()
                    Case "Newtonsoft.Json.Linq.JValue"
                        Return json.ToString()
                    Case "Newtonsoft.Json.Linq.JArray"
                        Dim joined As String = ""
                        Dim tempObj As JObject
                        For Each tempObj In json
                            If onlyFirstValue Then
                                joined = tempObj(key).ToString()
                                Exit For
                            Else
                                joined &= tempObj(key).ToString() & ", "
                            End If
                        Next

                        ' Example: names A and B build "A, B, ", Trim drops the trailing space,
                        ' and Trim(",") drops the last comma, giving "A, B". An empty array leaves
                        ' "".
                        joined = joined.Trim().Trim(",")
                        Return joined
                    Case "Newtonsoft.Json.Linq.JObject"
                        Return json.item(key).ToString()
                End Select
            End If
        Catch ex As Exception

        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the tag built from the first match, or Nothing if no request produced one. Failures
    ''' inside the body are logged or swallowed and are not rethrown to the caller.
    ''' </summary>
    Public Shared Function GetTag(File As String, Optional FetchArtCover As Boolean = True) As ID3Tag
        Logger.Log.newLine()

        Dim tag As ID3Tag = Nothing
        Try
            Dim tempCoverFile = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".png")
            Logger.Log.i(String.Format("Input file: {0}", File))
            Dim fpath = AudioHelper.GetWAVFile(File)
            Logger.Log.i(String.Format("Temp WAV file: {0}", fpath))
            If Not String.IsNullOrWhiteSpace(fpath) AndAlso IO.File.Exists(fpath) Then
                Try
                Using f As New IO.FileStream(fpath, IO.FileMode.Open)
                    Using reader As New IO.BinaryReader(f)
                        ' The whole file, header included, is read into memory and handed to the
                        ' fingerprinter.
                        Dim data As Byte() = reader.ReadBytes(f.Length)
                        Dim fp = CreateFingerprint(data)
                        ' The Base64 text is URL-encoded because it goes into a form-encoded body,
                        ' where + would otherwise be read as a space. If fingerprinting returned
                        ' Nothing, the conversion throws, and the outer handler logs it after the
                        ' Finally block has removed the temporary WAV.
                        Dim fpString = HttpUtility.UrlEncode(Convert.ToBase64String(fp))

                        Dim nvc As New Specialized.NameValueCollection()

                        ' Each entry maps an access key to its secret. The pairs are tried in the
                        ' order they were added, and a later pair is used only when the earlier
                        ' ones failed or found nothing.
                        nvc.Add("YOUR_ACCESS_KEY_1", "YOUR_ACCESS_SECRET_1")
                        nvc.Add("YOUR_ACCESS_KEY_2", "YOUR_ACCESS_SECRET_2")

                        Dim valid = False
                        Dim identifyCount = 0
                        For Each key As String In nvc
                            ' valid is set once a match has been turned into a tag, which stops
                            ' the loop before the next key pair.
                            If valid Then Exit For
                            Dim access_key = key
                            Dim access_secret = nvc(key)

                            Logger.Log.i(String.Format("Identify index: {0}", identifyCount + 1))
                            identifyCount += 1

                            Dim data_type = "fingerprint"
                            Dim sample_bytes = fp.Length
                            Dim signature_version = "1"
                            Dim timestamp = CStr(CommUtilities.Utils.GetTimestamp())
                            ' The signed text joins method, path, access key, data type, signature
                            ' version and timestamp with line feeds. The same key, type, version
                            ' and timestamp values are sent in the form body below.
                            Dim str_to_sign = "POST" & Chr(10) & "/v1/identify" & Chr(10) & access_key & Chr(10) & data_type & Chr(10) & _
                            signature_version & Chr(10) & timestamp

                            ' The signature is computed by the SHA1 helper from the secret and the
                            ' signed text, then URL-encoded for the form body.
                            Dim signature As String = HttpUtility.UrlEncode(CommUtilities.Utils.SHA1(access_secret, str_to_sign))
                            Dim postParams = String.Format("access_key={0}&data_type=fingerprint&sample_bytes={1}&sample={2}&signature_version=1&signature={3}&timestamp={4}", access_key, sample_bytes, fpString, signature, timestamp)

                            Dim url = "http://ap-southeast-1.api.acrcloud.com/v1/identify"

                            ' A new client is created for each key pair. The form content type is
                            ' set explicitly because UploadString posts the string as the raw
                            ' body.
                            Dim wc As New Net.WebClient()

                            wc.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                            wc.Encoding = Text.Encoding.UTF8

                            Dim result As String = ""
                            Try
                                result = wc.UploadString(url, postParams)
                            Catch ex As Exception
                                ' A failed request leaves the next key pair to be tried.
                                Logger.Log.e(ex)
                                Continue For
                            End Try
                            ' A blank response falls through to the "Could not find" log and on to
                            ' the next key pair. A non-blank response that isn't valid JSON makes
                            ' Parse throw, and the outer handler then ends the whole search, so
                            ' any remaining key pairs are skipped.
                            If Not String.IsNullOrWhiteSpace(result) Then
                                result = result.Trim()
                                Dim json = JObject.Parse(result)

                                ' Matches are read from metadata.music first and from a top-level
                                ' metainfos array otherwise. If neither holds an entry, the raw
                                ' response is logged and valid stays false, so the next key pair
                                ' is tried.
                                Dim musicsJson As JArray = GetJsonObject(json, New String() {"metadata", "music"})
                                If musicsJson Is Nothing Then
                                    musicsJson = GetJsonObject(json, New String() {"metainfos"})
                                End If
                                If musicsJson IsNot Nothing AndAlso musicsJson.Count > 0 Then
                                    Dim musicJson As JObject
                                    ' Only the first entry is used, because the loop exits after
                                    ' building one tag.
                                    For Each musicJson In musicsJson
                                        tag = New ID3Tag()

                                        ' A missing title leaves Title as Nothing rather than
                                        ' throwing.
                                        tag.Title = musicJson("title")
                                        Dim albumObj = GetJsonObject(musicJson, New String() {"album"})
                                        Dim genresObj = GetJsonObject(musicJson, New String() {"genres"})
                                        Dim artistsObj = GetJsonObject(musicJson, New String() {"artists"})

                                        ' Album, artist and genre are first read in nested form,
                                        ' as objects or arrays of objects with a name, so several
                                        ' artists become one comma-joined string such as "A, B".
                                        tag.Album = GetJsonString(albumObj, "name")
                                        tag.AlbumArtist = GetJsonString(artistsObj, "name")
                                        tag.Genre = GetJsonString(genresObj, "name")

                                        ' When the nested form is absent, the flat album and
                                        ' artist strings on the match are used instead, and a
                                        ' missing one leaves an empty string.
                                        If String.IsNullOrWhiteSpace(tag.Album) Then
                                            tag.Album = GetJsonString(musicJson, "album")
                                        End If
                                        If String.IsNullOrWhiteSpace(tag.AlbumArtist) Then
                                            tag.AlbumArtist = GetJsonString(musicJson, "artist")
                                        End If

                                        ' Performer always copies the artist text.
                                        tag.Performer = tag.AlbumArtist

                                        ' The external album ids, when present, allow direct album
                                        ' lookups that are tried before the name searches below.
                                        Dim spotifyAlbumIdObj = GetJsonObject(musicJson, New String() {"external_metadata", "spotify", "album", "id"})
                                        Dim itunesAlbumIdObj = GetJsonObject(musicJson, New String() {"external_metadata", "itunes", "album", "id"})

                                        Dim spotifyAlbumId As String = String.Empty
                                        Dim itunesAlbumId As String = String.Empty

                                        If spotifyAlbumIdObj IsNot Nothing Then spotifyAlbumId = spotifyAlbumIdObj.ToString()
                                        If itunesAlbumIdObj IsNot Nothing Then itunesAlbumId = itunesAlbumIdObj.ToString()

                                        Logger.Log.i(String.Format("Identify Result: {0}, {1}, {2}, {3}", tag.Album, tag.Title, tag.AlbumArtist, tag.Genre))

                                        If FetchArtCover Then
                                            'fetch artcover
                                            Try
                                                Logger.Log.i("Searching cover image...")

                                                ' Candidates are tried in the order added: iTunes
                                                ' lookup by id, Spotify album by id, Spotify track
                                                ' search by title, Spotify album search by album,
                                                ' then image searches by album plus artist and by
                                                ' title plus artist. Any exception in this Try, such
                                                ' as a bad JSON body or an undecodable image,
                                                ' abandons all remaining candidates but keeps the
                                                ' tag.
                                                Dim artcoverUrl As New List(Of String)()

                                                If Not String.IsNullOrWhiteSpace(itunesAlbumId) Then
                                                    artcoverUrl.Add(String.Format("https://itunes.apple.com/lookup?id={0}&entity=album", itunesAlbumId))
                                                End If
                                                If Not String.IsNullOrWhiteSpace(spotifyAlbumId) Then
                                                    artcoverUrl.Add(String.Format("https://api.spotify.com/v1/albums/{0}", spotifyAlbumId))
                                                End If
                                                If Not String.IsNullOrWhiteSpace(tag.Title) Then
                                                    artcoverUrl.Add(String.Format("https://api.spotify.com/v1/search?q={0}&type=track&limit=1", Uri.EscapeUriString(tag.Title)))
                                                End If
                                                If Not String.IsNullOrWhiteSpace(tag.Album) Then
                                                    artcoverUrl.Add(String.Format("https://api.spotify.com/v1/search?q={0}&type=album&limit=1", Uri.EscapeUriString(tag.Album)))
                                                End If
                                                If Not String.IsNullOrWhiteSpace(tag.Album) Then
                                                    ' Spaces in the album become + before escaping. For
                                                    ' album "Blue Sky" and artist "X" this gives
                                                    ' "Blue+Sky+X+album", while spaces in the artist are
                                                    ' turned into %20 by EscapeUriString.
                                                    artcoverUrl.Add(String.Format("http://www.bing.com/images/async?q={0}&async=content&first=0&count=1&qft=+filterui:imagesize-medium", Uri.EscapeUriString(String.Format("{0}+{1}+album", tag.Album.Replace(" ", "+"), tag.AlbumArtist))))
                                                End If
                                                If Not String.IsNullOrWhiteSpace(tag.Title) Then
                                                    artcoverUrl.Add(String.Format("http://www.bing.com/images/async?q={0}&async=content&first=0&count=1&qft=+filterui:imagesize-medium", Uri.EscapeUriString(String.Format("{0}+{1}+album", tag.Title.Replace(" ", "+"), tag.AlbumArtist))))
                                                End If

                                                Dim aurl As String
                                                For Each aurl In artcoverUrl
                                                    If Not String.IsNullOrWhiteSpace(aurl) Then
                                                        ' A candidate whose body comes back blank is
                                                        ' skipped.
                                                        Dim temp = CommUtilities.Utils.GetStringFromStream(GetStreamFromUrl(aurl))
                                                        If Not String.IsNullOrWhiteSpace(temp) Then
                                                            Dim sourceUri As New Uri(aurl)
                                                            Dim imageUrl = String.Empty
                                                            ' The host of the candidate URL decides how its body
                                                            ' is parsed into an image address.
                                                            Select Case sourceUri.Host.ToLower()
                                                                Case "api.spotify.com"
                                                                    Dim tempJson = JObject.Parse(temp)
                                                                    If tempJson IsNot Nothing Then
                                                                        Try
                                                                            ' Search URLs carry type=album or type=track. The
                                                                            ' album-by-id URL carries neither and is handled in
                                                                            ' the Else branch.
                                                                            If aurl.Contains("type=album") OrElse aurl.Contains("type=track") Then
                                                                                Dim albumsArray As JArray = Nothing
                                                                                If aurl.Contains("type=album") Then
                                                                                    albumsArray = GetJsonObject(tempJson, New String() {"albums", "items"})
                                                                                End If
                                                                                If aurl.Contains("type=track") Then
                                                                                    albumsArray = GetJsonObject(tempJson, New String() {"tracks", "items"})
                                                                                End If

                                                                                If albumsArray IsNot Nothing AndAlso albumsArray.Count > 0 Then
                                                                                    ' For both search kinds, the first item's
                                                                                    ' album.images array is read.
                                                                                    Dim album As JObject = albumsArray(0)
                                                                                    Dim imagesArray As JArray = GetJsonObject(album, New String() {"album", "images"})
                                                                                    If imagesArray IsNot Nothing Then
                                                                                        'get size 300 * 300
                                                                                        Dim imageJson As JObject
                                                                                        For Each imageJson In imagesArray
                                                                                            Dim width As String = imageJson("width")
                                                                                            Dim height As String = imageJson("height")
                                                                                            ' An entry qualifies when either its width or its
                                                                                            ' height is 300, and the first one that does wins.
                                                                                            ' Entries with missing or non-numeric sizes are
                                                                                            ' skipped.
                                                                                            If IsNumeric(width) AndAlso width = 300 Then
                                                                                                'OK
                                                                                            ElseIf IsNumeric(height) AndAlso height = 300 Then
                                                                                                'OK
                                                                                            Else
                                                                                                Continue For
                                                                                            End If
                                                                                            imageUrl = imageJson("url")
                                                                                            Exit For
                                                                                        Next

                                                                                        'get the first
                                                                                        If String.IsNullOrWhiteSpace(imageUrl) Then
                                                                                            ' When no entry measures 300, the first image is
                                                                                            ' used. An empty array makes this index throw, and
                                                                                            ' the surrounding Catch swallows it, so imageUrl
                                                                                            ' stays empty.
                                                                                            Dim r As JObject = imagesArray(0)
                                                                                            imageUrl = r("url")
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            Else
                                                                                Dim imageJson As JArray = GetJsonObject(tempJson, New String() {"images"})
                                                                                If imageJson IsNot Nothing Then
                                                                                    'get size 300 * 300
                                                                                    Dim r As JObject
                                                                                    ' This loop has no early exit, so when several
                                                                                    ' entries are 300 wide the last one is kept.
                                                                                    For Each r In imageJson
                                                                                        Dim width As String = r("width")

                                                                                        If IsNumeric(width) AndAlso width = 300 Then
                                                                                            imageUrl = r("url")
                                                                                        End If
                                                                                    Next

                                                                                    If String.IsNullOrWhiteSpace(imageUrl) Then
                                                                                        Dim firstImage As JObject = imageJson(0)
                                                                                        imageUrl = firstImage("url")
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Catch ex As Exception

                                                                        End Try
                                                                    End If
                                                                Case "itunes.apple.com"
                                                                    Dim tempJson = JObject.Parse(temp)
                                                                    If tempJson IsNot Nothing Then
                                                                        Dim results As JArray = GetJsonObject(tempJson, New String() {"results"})
                                                                        If results IsNot Nothing AndAlso results.Count > 0 Then
                                                                            Dim r As JObject = results(0)
                                                                            ' artworkUrl100 is preferred. A missing key makes
                                                                            ' GetJsonString return an empty string, which
                                                                            ' triggers the artworkUrl60 fallback.
                                                                            imageUrl = GetJsonString(r, "artworkUrl100")
                                                                            If String.IsNullOrWhiteSpace(imageUrl) Then
                                                                                imageUrl = GetJsonString(r, "artworkUrl60")
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Case "www.bing.com"
                                                                    ' Takes the first src attribute holding an http URL
                                                                    ' in the returned HTML. It then turns &amp; back
                                                                    ' into & so the URL can be requested.
                                                                    imageUrl = CommUtilities.Utils.RegexGet(temp, New String() {"src[\w\._]+=""http.*?""", """.*?""", "[^""]+"}, True).Replace("&amp;", "&")
                                                            End Select

                                                            ' An empty imageUrl sends the loop on to the next
                                                            ' candidate.
                                                            If Not String.IsNullOrWhiteSpace(imageUrl) Then
                                                                Logger.Log.i("Searching cover image: " & imageUrl)
                                                                Dim fstream As IO.Stream = GetStreamFromUrl(imageUrl)
                                                                If fstream IsNot Nothing Then
                                                                    ' Image.FromStream throws on data it can't decode,
                                                                    ' which ends the whole cover search through the
                                                                    ' outer Catch.
                                                                    Dim coverImage = Drawing.Image.FromStream(fstream)
                                                                    If coverImage IsNot Nothing Then
                                                                        Logger.Log.i(String.Format("cover image size: {0}x{1}", coverImage.Width, coverImage.Height, coverImage))

                                                                        ' The first decoded image becomes the tag's only
                                                                        ' picture, and Exit For stops any further
                                                                        ' candidates.
                                                                        tag.Pictures = New Drawing.Image() {coverImage}

                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            Catch ex As Exception

                                            End Try
                                        End If

                                        ' The counter is raised for every successful
                                        ' identification, whether or not a cover was found.
                                        SaveCount()

                                        valid = True
                                        Exit For
                                    Next
                                Else
                                    Logger.Log.i(result)
                                End If
                            Else
                                Logger.Log.i("Could not find any results.")
                            End If
                        Next
                    End Using
                End Using
                Finally

                ' When fpath equals the input path, the file is left alone. Otherwise the
                ' temporary WAV is deleted, even if identification threw.
                If fpath <> File Then
                    Try
                        IO.File.Delete(fpath)
                        Logger.Log.i("Delete temp WAV file: " & fpath)
                    Catch ex As Exception
                        Logger.Log.e(ex)
                    End Try
                End If
                End Try
            Else
                Logger.Log.i("Temp WAV file doesn't exist: " & fpath)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return tag
    End Function

    ''' <summary>
    ''' Returns a copy of the response body, or Nothing on any failure, including the 5 second
    ''' timeout. The response is released, so its connection serves the next request.
    ''' </summary>
    Private Shared Function GetStreamFromUrl(url As String) As IO.Stream
        Try
            Dim myHttpWebRequest As Net.HttpWebRequest = Net.HttpWebRequest.Create(url)
            myHttpWebRequest.Timeout = 5000
            Using myHttpWebResponse As Net.HttpWebResponse = myHttpWebRequest.GetResponse()
                Dim stream As New IO.MemoryStream()
                myHttpWebResponse.GetResponseStream().CopyTo(stream)
                ' Rewinding lets the caller read the copied body from its start.
                stream.Position = 0

                Return stream
            End Using
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Reports the largest count found in any store.
    ''' </summary>
    Public Shared Function IdentifiedCount() As Integer
        Return GetCount()
    End Function

    ''' <summary>
    ''' Writes zero to every store through SaveCount.
    ''' </summary>
    Public Shared Sub ResetIdentifiedCount()
        SaveCount(True)
    End Sub

    ''' <summary>
    ''' Writes one value to every store: zero on reset, otherwise the current maximum plus one.
    ''' Example: INI values 3 and 5 with a registry value of 4 make GetCount return 5, so 6 is
    ''' written everywhere. An exception silently stops the remaining writes.
    ''' </summary>
    Private Shared Sub SaveCount(Optional reset As Boolean = False)
        Try
            Dim count As Integer = 0
            If Not reset Then
                count = GetCount() + 1
            End If

            ' The number is passed through EncryptString before storing, and GetCount reverses it
            ' with DecryptString.
            Dim countStr As String = CommUtilities.Utils.EncryptString(CStr(count), "")

            For Each countFile In Config.IdentifiedCountFiles
                CommUtilities.Utils.INI.WriteINI("Main", "Identified", countStr, countFile)
                Try
                    ' Setting the hidden attribute is best effort, and a failure here doesn't stop
                    ' the other files or the registry write.
                    IO.File.SetAttributes(countFile, IO.FileAttributes.Hidden)
                Catch ex As Exception

                End Try
            Next

            ' The registry value is grouped under the last segment of the user data folder path.
            Dim appName As String = IO.Path.GetFileName(Config.UserAppDataPath)
            CommUtilities.Utils.WriteRegistry(appName, "Zenvitor.AudioIdentify.Identified", countStr)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the largest numeric value among the INI files and the registry, so removing or
    ''' lowering one copy doesn't lower the count while another copy holds more. Missing, blank or
    ''' non-numeric values are ignored, and with none left the result is 0.
    ''' </summary>
    Private Shared Function GetCount() As Integer
        Dim maxCount As Integer = 0

        Try
            Dim values As New List(Of String)()
            For Each countFile In Config.IdentifiedCountFiles
                Dim value = CommUtilities.Utils.INI.GetINI("Main", "Identified", "", countFile)

                If Not String.IsNullOrWhiteSpace(value) Then
                    value = CommUtilities.Utils.DecryptString(value, "")
                End If

                values.Add(value)
            Next

            Dim appName As String = IO.Path.GetFileName(Config.UserAppDataPath)
            Dim reg = CommUtilities.Utils.GetRegistry(appName, "Zenvitor.AudioIdentify.Identified", "")
            If reg IsNot Nothing Then
                reg = CommUtilities.Utils.DecryptString(reg.ToString(), "")
                values.Add(reg)
            End If

            Dim tempStr As String
            For Each tempStr In values
                If Not String.IsNullOrWhiteSpace(tempStr) AndAlso IsNumeric(tempStr) Then
                    ' IsNumeric also accepts text such as "1.5". Integer.Parse then throws, the
                    ' Catch swallows it, and the maximum found so far is returned.
                    maxCount = Math.Max(maxCount, Integer.Parse(tempStr))
                End If
            Next

        Catch ex As Exception

        End Try

        Return maxCount
    End Function
End Class
