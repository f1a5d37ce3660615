' Holds one page of station results and keeps the shared caches used around searching. These are
' an in-memory dictionary of result pages, a seven-day disk cache of downloaded content, and a
' station image folder. Cache dictionaries are created lazily on the first get or save, and saves
' never overwrite an existing key. GetImage serves an image from the cache folder, downloading it
' there first when absent, and falls back to the bundled default picture on any failure.
Imports Zenvitor.CommUtilities
Imports System.IO
Imports System.Drawing

Public Class RadioStation

    ''' <summary>
    ''' Shared by all callers and keyed either by search URL or by "GenreID#Culture#Page"; Nothing
    ''' until first use.
    ''' </summary>
    Private Shared m_cacheDictionary As Dictionary(Of String, RadioStation) = Nothing

    Public Property TotalCount As Integer = 0
    Public Property CurrentPage As Integer = 0
    Public Property GenreInfo As GenreInfo = Nothing
    Public Property Items As StationInfo() = Nothing

    Public ReadOnly Property CountPerPage As Integer
        Get
            Return 20
        End Get
    End Property

    Friend Shared Sub CacheSave(GenreID As String, Culture As String, Page As Integer, Station As RadioStation)
        ' Example: genre "12", culture "en", page 2 gives the key "12#en#2".
        Dim Key As String = String.Format("{0}#{1}#{2}", GenreID, Culture, Page)
        CacheSave(Key, Station)
    End Sub

    Friend Shared Function CacheGet(GenreID As String, Culture As String, Page As Integer) As RadioStation
        Dim Key As String = String.Format("{0}#{1}#{2}", GenreID, Culture, Page)
        Return CacheGet(Key)
    End Function

    Friend Shared Sub CacheSave(Key As String, Station As RadioStation)
        If m_cacheDictionary Is Nothing Then
            m_cacheDictionary = New Dictionary(Of String, RadioStation)
        End If

        ' An existing entry is kept, so the first page saved under a key wins.
        If Not m_cacheDictionary.ContainsKey(Key) Then
            m_cacheDictionary.Add(Key, Station)
        End If
    End Sub

    Friend Shared Function CacheGet(Key As String) As RadioStation
        If m_cacheDictionary Is Nothing Then
            m_cacheDictionary = New Dictionary(Of String, RadioStation)
        End If

        If m_cacheDictionary.ContainsKey(Key) Then
            Return m_cacheDictionary(Key)
        Else
            Return Nothing
        End If
    End Function

    Friend Shared Function GetCacheContentFromDisk(Type As String, ID As String, Culture As String, Page As Integer) As String
        Try
            ' The file name is the lowercased type plus a 32-character MD5 of ID, Culture and Page
            ' concatenated, e.g. type "Genre" gives "genre-<hash>.cache"; SaveCacheContentToDisk
            ' builds the same name, so both must change together.
            Dim cachePath As String = System.IO.Path.Combine(Config.StationContentCacheDir, String.Format("{0}-{1}.cache", Type.ToLower(), Utils.MD5(ID & Culture & Page, 32)))

            If System.IO.File.Exists(cachePath) Then

                Dim lastWriteTime As DateTime = System.IO.File.GetLastWriteTime(cachePath)
                ' This is the absolute difference in days as counted by DateDiff, so a future
                ' timestamp ages too; at 7 or more days the file is deleted and nothing is
                ' returned from it.
                Dim diffDays As Long = Math.Abs(DateDiff(DateInterval.Day, lastWriteTime, Now()))
                If diffDays >= 7 Then
                    System.IO.File.Delete(cachePath)
                Else
                    Dim html As String = System.IO.File.ReadAllText(cachePath)
                    Return html
                End If
            End If

        Catch ex As Exception
        End Try

        ' Missing, expired or unreadable files all return an empty string, which callers treat as
        ' no cached content.
        Return String.Empty
    End Function

    Friend Shared Sub SaveCacheContentToDisk(Type As String, ID As String, Culture As String, Page As Integer, Html As String)
        Try
            Dim cachePath As String = System.IO.Path.Combine(Config.StationContentCacheDir, String.Format("{0}-{1}.cache", Type.ToLower(), Utils.MD5(ID & Culture & Page, 32)))
            ' Write errors are swallowed, so a failed save only shows up as a later cache miss.
            System.IO.File.WriteAllText(cachePath, Html)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps station ID to URL and is created lazily, like the page cache.
    ''' </summary>
    Private Shared cachePlaybackableUrls As Dictionary(Of String, String)

    Private Shared Sub paybackableUrlsCacheSave(StationID As String, Url As String)
        If cachePlaybackableUrls Is Nothing Then
            cachePlaybackableUrls = New Dictionary(Of String, String)
        End If

        If Not cachePlaybackableUrls.ContainsKey(StationID) Then
            cachePlaybackableUrls.Add(StationID, Url)
        End If
    End Sub

    Private Shared Function playbackableUrlsCacheGet(StationID As String) As String
        If cachePlaybackableUrls Is Nothing Then
            cachePlaybackableUrls = New Dictionary(Of String, String)
        End If

        If cachePlaybackableUrls.ContainsKey(StationID) Then
            Return cachePlaybackableUrls(StationID)
        Else
            Return String.Empty
        End If
    End Function

    Public Shared Function GetPlaybackableUrl(StationInfo As StationInfo) As String
        Try
            ' The URL is built from the station ID and Culture, where Culture is the value Search
            ' copied from its Language argument; an exception gives an empty string.
            Dim result As String = BuildUrl.GetStationInfo(StationInfo.ID, StationInfo.Culture)

            Return result
        Catch ex As Exception
            Log.e(ex)
        End Try

        Return String.Empty

    End Function

    Private Shared Function IsPathInsideFolder(folder As String, filePath As String) As Boolean
        ' A blank folder resolves to the current directory, and the trailing separator stops a
        ' sibling such as "cache2" from matching "cache"; the prefix test ignores case.
        Dim baseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseFull &= Path.DirectorySeparatorChar
        End If
        Dim fileFull As String = Path.GetFullPath(filePath)
        Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function GetImage(StationID As String, StationImageUrl As String) As Image
        Try
            Dim imagePath As String = Path.Combine(Config.StationImageCacheDir, StationID & ".jpg")
            ' A StationID with path segments such as "..\x" can resolve outside the folder; such
            ' paths return the default image before any file access.
            If Not IsPathInsideFolder(Config.StationImageCacheDir, imagePath) Then
                Return Global.Zenvitor.Radio.My.Resources.Resources.default_radio_station
            End If
            If File.Exists(imagePath) Then
                ' A cached file is reused by station ID, and the image URL is then ignored.
                Return CType(Image.FromFile(imagePath), Bitmap)
            Else
                Dim wc = New System.Net.WebClient()
                wc.DownloadFile(StationImageUrl, imagePath)

                ' After downloading, the image is loaded from disk; download or load errors reach
                ' the catch and yield the default image.
                If File.Exists(imagePath) Then
                    Return CType(Image.FromFile(imagePath), Bitmap)
                End If
            End If


        Catch ex As Exception
            Log.e(ex)
        End Try

        Return Global.Zenvitor.Radio.My.Resources.Resources.default_radio_station

    End Function

End Class
