' Downloads the audio of a media page in the background, then converts it to the chosen format and
' writes an ID3 tag. A caller builds a Downloader with a page URL, sets the shared OutputFolder
' and calls StartDownload. StartDownload runs _StartDownload on its own thread, which gets media
' info from YTHelper through a shared 30-minute cache and picks a direct stream URL. It writes the
' bytes to a temp file, resuming with HTTP Range over up to four attempts, and hands that file to
' a Converter whose events finish the job. All progress and state sit in one DownloaderEventArgs
' instance that every event carries, while a one-second timer adds elapsed time and speed.
Imports System.IO
Imports Zenvitor.AudioConverter
Imports Zenvitor.CommUtilities
Imports Zenvitor.Utils.ID3
Imports System.Timers

''' <summary>
''' Each instance serves one URL. The shared members hold the settings, the site list, the info
''' cache and the list of started downloads, which every instance reads.
''' </summary>
Public Class Downloader
    '' config
    Dim _OutputQuality As enumDownloadQuality = enumDownloadQuality.High
    ''' <summary>
    ''' Init replaces this with the extension of a given output file, and _StartDownload falls back
    ''' to "mp3" when it is empty. It is lower-cased when it becomes part of a generated file name.
    ''' </summary>
    Dim m_outputFormat As String = "mp3"
    ''' <summary>
    ''' A new array is built on each call, so a caller that edits the result doesn't change what
    ''' other callers get.
    ''' </summary>
    Public Shared ReadOnly Property OutputFormats() As String()
        Get
            Return New String() {"MP3", "MP2", "M4A", "WMA", "AAC", "AC3", "FLAC", "WAV"}
        End Get
    End Property

    Public Shared ReadOnly Property OutputQualities() As String()
        Get
            Return New String() {"High", "Standard", "Low"}
        End Get
    End Property

    Public Property OutputQuality() As enumDownloadQuality
        Get
            Return _OutputQuality
        End Get
        Set(value As enumDownloadQuality)
            _OutputQuality = value
        End Set
    End Property

    Public Property OutputFormat() As String
        Get
            Return m_outputFormat
        End Get
        Set(value As String)
            m_outputFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by every Downloader. StartDownload throws while this is empty and creates the folder
    ''' when it is missing.
    ''' </summary>
    Public Shared Property OutputFolder() As String = String.Empty

    Public Shared Property PlaySoundWhenDownloadCompleted() As Boolean = True

    '' features
    Dim m_httpRequest As System.Net.HttpWebRequest = Nothing
    Dim m_httpResponse As System.Net.HttpWebResponse = Nothing
    ''' <summary>
    ''' Stays set after an attempt closes it. A closed FileStream reports CanRead as False, so the
    ''' next attempt skips closing it again.
    ''' </summary>
    Dim m_fileStream As System.IO.Stream = Nothing
    ''' <summary>
    ''' Number of bytes already in the temp file when the current attempt began. It drives the Range
    ''' header and is the base of the speed figure.
    ''' </summary>
    Dim m_startPos As Long = 0
    Dim m_logList As New System.Text.StringBuilder
    ''' <summary>
    ''' The same object is mutated and passed to every event, so a handler sees the current values,
    ''' not a snapshot taken when the event was raised.
    ''' </summary>
    Dim m_eventArgs As New DownloaderEventArgs

    ''' <summary>
    ''' Runs only while the state is DOWNLOADING and is never reset, so it adds up download time
    ''' over all attempts and resumes.
    ''' </summary>
    Dim m_stopWatch As New Stopwatch
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, not on the download thread.
    ''' </summary>
    Dim m_timer As New System.Timers.Timer()
    ''' <summary>
    ''' StartDownload replaces this with a new thread on every call.
    ''' </summary>
    Dim m_thread As System.Threading.Thread
    ''' <summary>
    ''' Kept so PauseDownload can stop a conversion that is under way.
    ''' </summary>
    Dim m_converter As Converter = Nothing

    Private Shared m_supportedSites As String() = Nothing
    ''' <summary>
    ''' The downloads of this run that have started; their output files are taken for the others.
    ''' </summary>
    Private Shared m_started As New List(Of Downloader)
    ''' <summary>
    ''' PauseDownload sets this before aborting the thread, and _StartDownload clears it at the
    ''' start. Catch blocks and the read loop check it so a pause isn't reported as an error.
    ''' </summary>
    Dim m_stopped As Boolean = False
    Dim m_speed As Double = 0
    ''' <summary>
    ''' Full size of the media, including any resumed part. It is the denominator of every progress
    ''' event.
    ''' </summary>
    Dim m_totalBytes As Long = 0
    Dim m_downloadedBytes As Long = 0

    '' events
    Public Event onConvertProgressChanged(sender As Downloader, process As Double)
    ''' <summary>
    ''' Raised from the timer thread or the worker thread, never from the thread that created the
    ''' Downloader, so UI handlers must marshal their calls.
    ''' </summary>
    Public Event onDownloadProgressChanged(sender As Downloader, totalLength As Long, downloadedLength As Long, speed As Double)
    Public Event onDownloadStateChanged(sender As Downloader, e As DownloaderEventArgs)
    Public Event onDownloadVideoInfoReceived(sender As Downloader, e As DownloaderEventArgs)

#Region "Update Info"

    ''' <summary>
    ''' Central state switch. It keeps the stopwatch running only during DOWNLOADING. On COMPLETED
    ''' it stops the timer and sends a last progress event with downloaded equal to total, so
    ''' listeners see the bar full.
    ''' </summary>
    Private Sub ChangeState(state As enumDownloadState)
        Log("*" + state.ToString() + "*")
        If state = enumDownloadState.STATE_DOWNLOADING Then
            m_stopWatch.Start()
        Else
            m_stopWatch.Stop()
        End If
        If state = enumDownloadState.STATE_COMPLETED Then
            m_timer.Stop()
            RaiseEvent onDownloadProgressChanged(Me, m_totalBytes, m_totalBytes, m_speed)
        End If
        m_eventArgs.State = state
        RaiseEvent onDownloadStateChanged(Me, m_eventArgs)
    End Sub

    Private Sub TimerElapsed(sender As Object, e As ElapsedEventArgs)
        Try
            ' ElapsedSeconds counts timer ticks, not wall time, and only while connecting or
            ' downloading.
            If m_eventArgs.State = enumDownloadState.STATE_CONNECTION OrElse m_eventArgs.State = enumDownloadState.STATE_DOWNLOADING Then
                m_eventArgs.ElapsedSeconds += 1
            End If
            If m_eventArgs.State = enumDownloadState.STATE_DOWNLOADING Then
                ' Speed is bytes received since this attempt's start position divided by the
                ' stopwatch seconds. For example, start 0, 2,000,000 bytes received and 4,000 ms
                ' elapsed gives 500,000 bytes per second.
                m_speed = (m_downloadedBytes - m_startPos) / (m_stopWatch.ElapsedMilliseconds / 1000)
                RaiseEvent onDownloadProgressChanged(Me, m_totalBytes, m_downloadedBytes, m_speed)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    Private Sub Log(content As String, Optional logType As CommUtilities.enumLogType = enumLogType.LOG_DEBUG)
        ' An aborted thread's exception text is dropped, so a pause leaves no error lines in the
        ' log.
        If Not content.Contains("System.Threading.ThreadAbortException") Then
            m_logList.Append(String.Format("{0} ： {1}", DateTime.Now.ToString(), content) + vbCrLf)
            Logger.Log.log(logType, content)
        End If
    End Sub

#End Region

    Public ReadOnly Property Url() As String
        Get
            Return m_eventArgs.Url
        End Get
    End Property

    Public ReadOnly Property Logs() As String
        Get
            Return m_logList.ToString()
        End Get
    End Property

    Public ReadOnly Property State() As enumDownloadState
        Get
            Return m_eventArgs.State
        End Get
    End Property

    ''' <summary>
    ''' The setter writes straight into the event args. _StartDownload can still add a number to
    ''' this name, or build one from the title when it is empty.
    ''' </summary>
    Public Property OutputFile() As String
        Get
            Return m_eventArgs.OutputFile
        End Get
        Set(value As String)
            m_eventArgs.OutputFile = value
        End Set
    End Property

    Public ReadOnly Property TempFile() As String
        Get
            Return m_eventArgs.TempFile
        End Get
    End Property

    Public Shared ReadOnly Property HelperVersion() As String
        Get
            Return YTHelper.YTVersion
        End Get
    End Property

    '# http://rg3.github.io/youtube-dl/supportedsites.html
    Public Shared ReadOnly Property SupportedSites() As String()
        Get
            ' Loaded once on first use from the embedded resource, then reused by every caller and
            ' every instance.
            If m_supportedSites Is Nothing Then
                ' Splits on both CRLF and LF and drops empty entries, so blank lines and a
                ' trailing newline add nothing.
                m_supportedSites = CommUtilities.Utils.GetStringFromStream(CommUtilities.Utils.GetResource("YouTubeDL_Sites.txt")).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                ' Sorting means the index from GetSiteIndex is a position in the sorted list, not
                ' in the resource text.
                Array.Sort(m_supportedSites)
            End If
            Return m_supportedSites
        End Get
    End Property

    Public Shared Function GetSiteIndex(Url As String) As Integer
        Dim defaultIndex As Integer = -1
        Try
            Dim siteUri As New Uri(Url)
            Dim domain As String = siteUri.Host.ToLower().Replace("www.", "")
            Return Array.IndexOf(SupportedSites, domain)
        Catch ex As Exception
        End Try
        Return defaultIndex
    End Function

#Region "Custom Methods"

    ''' <summary>
    ''' Missing parts are passed as empty strings. An empty output file later leads to a name built
    ''' from the media title.
    ''' </summary>
    Public Sub New(Url As String)
        Me.Init(Url, "", "", "", "", "")
    End Sub

    Public Sub New(Url As String, OutputFile As String)
        Me.Init(Url, OutputFile, "", "", "", "")
    End Sub

    Public Sub New(Url As String, ID3Title As String, ID3Artist As String, ID3Album As String, ID3CoverUrl As String)
        Me.Init(Url, "", ID3Title, ID3Artist, ID3Album, ID3CoverUrl)
    End Sub

    Public Sub New(Url As String, ID3Title As String, ID3Artist As String, ID3Album As String, ID3CoverUrl As String, OutputFile As String)
        Me.Init(Url, OutputFile, ID3Title, ID3Artist, ID3Album, ID3CoverUrl)
    End Sub

    ''' <summary>
    ''' Shared setup for all constructors. It is called once per instance, so the timer handler is
    ''' attached only once.
    ''' </summary>
    Private Sub Init(Url As String, OutputFile As String, ID3Title As String, ID3Artist As String, ID3Album As String, ID3CoverUrl As String)
        m_eventArgs.Url = Url
        If Not String.IsNullOrEmpty(OutputFile) Then
            ' Takes the format from the file extension. For example, "C:\out\song.MP3" gives
            ' "MP3".
            OutputFormat = Path.GetExtension(OutputFile).Replace(".", "").Trim()
        End If
        m_eventArgs.OutputFile = OutputFile
        m_eventArgs.ID3Title = ID3Title
        m_eventArgs.ID3Artist = ID3Artist
        m_eventArgs.ID3Album = ID3Album
        m_eventArgs.ID3CoverUrl = ID3CoverUrl
        AddHandler m_timer.Elapsed, AddressOf TimerElapsed
        m_timer.Interval = 1000
        ' The timer starts here, before StartDownload, and only the COMPLETED state stops it.
        m_timer.Start()
    End Sub

    Public Shared Sub Init()
        YTHelper.Update()
    End Sub

    ''' <summary>
    ''' Tries the cache first when allowed, then YTHelper. Any exception is logged and gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetVideoInfo(url As String, Optional enableCache As Boolean = True) As VideoInfo
        Dim info As VideoInfo = Nothing
        Try
            Dim helper As New YTHelper()
            If enableCache Then info = getYouTubeCacheInfo(url)
            If info Is Nothing Then info = helper.GetInfo(url)
            ' Only results with a format list are stored. Storing a cache hit again renews its
            ' timestamp, so a URL that is used often stays cached.
            If info IsNot Nothing AndAlso info.Formats IsNot Nothing Then
                addYouTubeCacheInfo(url, info)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return info
    End Function

    ''' <summary>
    ''' Returns stream URLs in a fixed priority order for the given player version, or Nothing when
    ''' no format of the media matches.
    ''' </summary>
    Public Shared Function GetYouTubePlaybackableUrl(url As String, wmpVersion As String, Optional enableCache As Boolean = True) As String()
        Try
            Dim info As VideoInfo = Nothing
            If enableCache Then info = getYouTubeCacheInfo(url)
            If info Is Nothing Then info = GetVideoInfo(url)
            If info IsNot Nothing AndAlso info.Formats IsNot Nothing Then
                Dim formats As New List(Of String), _playbackableFormats As New List(Of String)
                ' Worked cases: version "12.0.9600.x" gives 139, 140, 171, 172, then the common
                ' ids. Version "12.0.7601.x" gives 171, 172 first. An empty, unparsable or pre-12
                ' version falls through to 171, 172, 139, 140.
                If Not String.IsNullOrWhiteSpace(wmpVersion) Then
                    Try
                        Dim tmpVersion As Version = Version.Parse(wmpVersion)
                        If Not tmpVersion Is Nothing AndAlso tmpVersion.Major >= 12 Then
                            If tmpVersion.Build >= 9600 Then
                                _playbackableFormats.AddRange({"139", "140"}) '' no more usable, wmp 12.0.9600 not tested
                            End If
                            _playbackableFormats.AddRange({"171", "172"})
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If _playbackableFormats.Count = 0 Then
                    _playbackableFormats.AddRange({"171", "172"})
                    _playbackableFormats.AddRange({"139", "140"}) '' no more usable
                End If
                _playbackableFormats.AddRange({"18"})
                _playbackableFormats.AddRange({"43", "59", "78"})
                _playbackableFormats.AddRange({"22"})
                _playbackableFormats.AddRange({"45"})
                ' The outer loop runs over the priority ids, so the result order follows the
                ' priority list and not the order of info.Formats.
                For Each formatId As String In _playbackableFormats
                    For Each vii As VideoFormatItem In info.Formats
                        If formatId = vii.format_id Then
                            formats.Add(vii.url)
                        End If
                    Next
                Next
                ' The cache is only refreshed when at least one URL was found.
                If formats.Count > 0 Then
                    addYouTubeCacheInfo(url, info)
                    Return formats.ToArray()
                End If
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first URL in priority order that contains "videoplayback?", searching the audio
    ''' ids before the combined video ids. It returns an empty string when nothing matches or vi is
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetYouTubeDownloadableUrl(vi As VideoInfo, Optional quality As enumDownloadQuality = enumDownloadQuality.High) As String
        Try
            If vi.Formats IsNot Nothing Then
                '' audio
                Dim formats() = {"141", "172", "140", "171", "139"} '' low, medium, high
                ' Any quality whose enum value isn't 0 switches to the second audio order.
                If quality <> 0 Then
                    formats = {"140", "171", "141", "172", "139"}
                End If
                '' video & audio
                Dim videoFormats() = {"18", "34", "43", "35", "44", "5", "6", "22", "45", "37", "46", "38"}
                '' get audio
                For Each formatId In formats
                    For Each vii As VideoFormatItem In vi.Formats
                        If vii IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(vii.format_id) Then
                            If vii.format_id = formatId AndAlso vii.url.Contains("videoplayback?") Then
                                Return vii.url
                            End If
                        End If
                    Next
                Next
                '' if no audio available, get video
                For Each formatId In videoFormats
                    For Each vii As VideoFormatItem In vi.Formats
                        If vii IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(vii.format_id) Then
                            If vii.format_id = formatId AndAlso vii.url.Contains("videoplayback?") Then
                                Return vii.url
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return String.Empty
    End Function

#End Region

#Region "Download"

    ''' <summary>
    ''' Checks and creates the output folder on the caller's thread, so a missing folder setting
    ''' throws to the caller and never reaches the worker.
    ''' </summary>
    Public Sub StartDownload()
        If String.IsNullOrEmpty(OutputFolder) Then
            Throw New Exception("Download output folder is null, please set it first")
        End If
        If Not Directory.Exists(OutputFolder) Then
            Directory.CreateDirectory(OutputFolder)
        End If
        m_eventArgs.ElapsedSeconds = 0
        ' Each call starts a new thread. ResumeDownload relies on this to run the whole attempt
        ' loop again.
        m_thread = New System.Threading.Thread(AddressOf _StartDownload)
        m_thread.Start()
    End Sub


    ''' <summary>
    ''' Worker body. It makes up to four attempts, each of which opens or resumes the temp file,
    ''' fetches info, requests the stream and copies it, then converts once the file is whole. A
    ''' failure inside an attempt moves on to the next attempt, and the check after the loop turns
    ''' an unfinished run into an error.
    ''' </summary>
    Private Sub _StartDownload()
        Logger.Log.newLine()

        If String.IsNullOrEmpty(OutputFormat) Then
            OutputFormat = "mp3"
        End If
        ' Only the first attempt may use cached info. Retries fetch fresh info, since a cached
        ' stream URL may be what failed.
        Dim enableVideoCache As Boolean = True
        m_stopped = False
        ' A planned file that exists, or that another download of this run makes, is numbered on
        ' (e.g. "song (1).mp3"), and its temp file follows the new name.
        SyncLock m_started
            Dim planned As String = OutputFile, n As Integer = 0
            ' Every candidate name is built from the planned name, never from the previous
            ' candidate. For example, "song.mp3" becomes "song (1).mp3" and then "song (2).mp3",
            ' not "song (1) (1).mp3". This instance is excluded, so a resumed download keeps its
            ' own name.
            While Not String.IsNullOrEmpty(planned) AndAlso (File.Exists(OutputFile) OrElse m_started.Exists(Function(d) d IsNot Me AndAlso d.OutputFile = OutputFile))
                n += 1
                m_eventArgs.OutputFile = Path.Combine(Path.GetDirectoryName(planned), String.Format("{0} ({1}){2}", Path.GetFileNameWithoutExtension(planned), n, Path.GetExtension(planned)))
            End While
            ' The list is shared and locked, so two downloads starting together can't pick the
            ' same name. Nothing in this class removes entries.
            If Not m_started.Contains(Me) Then m_started.Add(Me)
        End SyncLock
        Try
            ' Attempt numbers run from 0 to 3, which gives four attempts.
            For retryCount As Integer = 0 To 3
                If m_eventArgs.State = enumDownloadState.STATE_COMPLETED Then
                    Exit Sub
                End If
                Me.ChangeState(enumDownloadState.STATE_CONNECTION)
                If retryCount = 0 Then
                    Log("Connecting to " + m_eventArgs.Url)
                Else
                    Log("RETRY " + retryCount.ToString() + " => Connecting to " + m_eventArgs.Url)
                End If

                ''# setup
                Dim item As VideoInfo, realUrl As String

                ' A process-wide setting that affects every HttpWebRequest in the application, not
                ' only this download.
                System.Net.ServicePointManager.DefaultConnectionLimit = 100

                ''# get filename
                Try
                    ' When a temp file is already there, the earlier partial data is kept and the
                    ' download resumes from its end.
                    If Not String.IsNullOrEmpty(TempFile) Then
                        If File.Exists(TempFile) Then
                            If m_fileStream IsNot Nothing AndAlso m_fileStream.CanRead AndAlso m_fileStream.CanSeek AndAlso m_fileStream.CanWrite Then
                                m_fileStream.Flush()
                                m_fileStream.Close()
                                Log("Close the previous file stream")
                            End If
                            m_fileStream = File.Open(TempFile, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
                            m_startPos = m_fileStream.Length
                            ' The file opens at position 0, so seeking by its length from Current
                            ' moves to the end and later writes append.
                            m_fileStream.Seek(m_startPos, SeekOrigin.Current)
                            Log("Continue to download from " + m_startPos.ToString())
                        Else
                            m_fileStream = New FileStream(TempFile, FileMode.Create, FileAccess.Write)
                            m_startPos = 0
                        End If
                    End If
                Catch ex As Exception
                    Log(ex.ToString(), enumLogType.LOG_ERROR)
                End Try

                ''# check website
                Dim host As String = New Uri(m_eventArgs.Url).Host.ToLower()

                ''# fetch media info
                Log("Fetching media info...")
                item = GetVideoInfo(m_eventArgs.Url, enableVideoCache)
                enableVideoCache = False
                If item Is Nothing Then
                    Log("Fetching media info... Nothing, try it again...", enumLogType.LOG_WARNING)
                    If m_fileStream IsNot Nothing Then m_fileStream.Close()
                    ' The Finally of the attempt isn't reached from here, so the stream is closed
                    ' before moving on.
                    Continue For
                End If
                m_eventArgs.Title = item.Title
                Log("Video title: " + item.Title)
                ' Concatenating with "" turns a Nothing thumbnail into an empty string before
                ' Replace runs.
                m_eventArgs.ThumbnailUrl = (item.Thumbnail & "").Replace("maxresdefault.jpg", "default.jpg") ''default.jpg
                ' Caches the image under a hash of the page URL, which is the key that
                ' GetThumbnailImage(Url) uses when tagging.
                Me.SaveThumbnail(m_eventArgs.ThumbnailUrl, m_eventArgs.Url)

                ''# fetch real address
                realUrl = item.VideoUrl
                If host.Contains("youtube.com") OrElse host.Contains("youtu.be") Then
                    realUrl = GetYouTubeDownloadableUrl(item, enumDownloadQuality.High)
                End If

                ''# no filenames
                If String.IsNullOrEmpty(m_eventArgs.OutputFile) Then
                    Dim filename As String = CommUtilities.Utils.RemoveInvalidChars(item.Title)
                    If String.IsNullOrEmpty(filename) OrElse String.IsNullOrWhiteSpace(filename) Then
                        filename = DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss fff")
                    End If
                    m_eventArgs.OutputFile = CommUtilities.Utils.GetNoDuplicateName(Path.Combine(OutputFolder, String.Format("{0}.{1}", filename, OutputFormat.ToLower())))
                End If
                Log("Download output file: " + m_eventArgs.OutputFile)
                Log("Download temp file: " + m_eventArgs.TempFile)
                RaiseEvent onDownloadVideoInfoReceived(Me, m_eventArgs)

                ''# real address
                Log("Redirect to " + realUrl)

                ''# create
                m_httpRequest = DirectCast(System.Net.WebRequest.Create(realUrl), System.Net.HttpWebRequest)
                ' The request waits 20,000 ms, that is 20 seconds, for a response before
                ' GetResponse throws.
                m_httpRequest.Timeout = 20000
                If m_startPos > 0 Then
                    ' Asks for bytes from m_startPos to the end. Whether the server honours this
                    ' is checked after the response arrives.
                    m_httpRequest.AddRange(m_startPos)
                End If
                If Not String.IsNullOrEmpty(item.UserAgent) Then
                    m_httpRequest.UserAgent = item.UserAgent
                End If

                Try
                    '# got response (wait time <= timeout)
                    Try
                        ' Any failure here goes to the catch below, which starts the next attempt.
                        ' The Finally still closes the file stream.
                        m_httpResponse = DirectCast(m_httpRequest.GetResponse(), System.Net.HttpWebResponse)

                        ''# http header
                        Dim headers As System.Net.WebHeaderCollection = m_httpResponse.Headers, enumer As System.Collections.IEnumerator = headers.GetEnumerator()
                        Log(String.Concat("    HTTP/", m_httpResponse.ProtocolVersion.ToString(), "  ", m_httpResponse.StatusCode, "  ", m_httpResponse.StatusDescription))
                        Dim key As String, values() As String, index As Short = 0, extName As String = ""
                        ' The enumerator only counts the headers. The running index reads each key
                        ' by position.
                        While enumer.MoveNext()
                            key = headers.GetKey(index)
                            values = headers.GetValues(key)
                            Try
                                If key = "Content-Type" Then
                                    ' The guessed extension is only written to the log and doesn't
                                    ' change the output format.
                                    extName = Utils.GuessExtensionName(values(0).ToLower().Replace("Content-Type:", "").Trim(), Url)
                                    If extName <> "" Then
                                        Log("    Guess extension name: " + extName)
                                    End If
                                End If
                            Catch ex As Exception
                                Log(ex.ToString(), enumLogType.LOG_ERROR)
                            End Try
                            If {"Accept-Ranges", "Content-Length", "Content-Type"}.Contains(key) Then
                                Log(String.Concat("    ", key, ": ", values(0)))
                            End If
                            index += 1
                        End While
                    Catch ex As Exception
                        enableVideoCache = False
                        Log("Get response error, try it again => " + ex.ToString(), enumLogType.LOG_ERROR)
                        Continue For
                    End Try

                    ''# download
                    ' A server that ignores the Range header sends the whole file again: start over.
                    If m_startPos > 0 AndAlso m_httpResponse.StatusCode <> Net.HttpStatusCode.PartialContent Then
                        m_fileStream.SetLength(0)
                        m_startPos = 0
                    End If
                    ' For a ranged response, ContentLength is only the remaining part. For
                    ' example, 1,000,000 bytes on disk and 4,000,000 announced give a total of
                    ' 5,000,000.
                    m_totalBytes = m_httpResponse.ContentLength + m_startPos
                    If m_totalBytes <= 0 Then
                        Log("Invalid content length", enumLogType.LOG_ERROR)
                        ' A fixed total of 1073741824 bytes is used so that progress events still
                        ' have a positive denominator.
                        m_totalBytes = 1073741824
                    End If

                    Dim responseStream As Stream = m_httpResponse.GetResponseStream()
                    ChangeState(enumDownloadState.STATE_DOWNLOADING)

                    ' Reached only when no stream was created earlier, for example when no temp
                    ' file name was known at the start of the attempt.
                    If m_fileStream Is Nothing Then
                        m_fileStream = New FileStream(TempFile, FileMode.Create, FileAccess.Write)
                    End If
                    m_downloadedBytes = m_startPos
                    ' A VB array bound of 4096 gives 4097 bytes, so each Read fills up to 4097
                    ' bytes.
                    Dim buff(4096) As Byte, count As Long = responseStream.Read(buff, 0, buff.Length)
                    While count > 0
                        ' This is counted before the write. Each attempt resets the counter from
                        ' the temp file length, so the count never carries over between attempts.
                        m_downloadedBytes += count
                        Try
                            m_fileStream.Write(buff, 0, CInt(count))
                            count = responseStream.Read(buff, 0, buff.Length)
                        Catch ex As Exception
                            ' A lost connection: the next attempt resumes from the temp file.
                            Log(ex.ToString(), enumLogType.LOG_ERROR)
                            Continue For
                        End Try
                        ' The pause flag is checked after each chunk. Leaving the loop here skips
                        ' conversion, because the checks below need m_stopped to be False.
                        If m_stopped Then
                            Exit While
                        End If
                    End While
                    responseStream.Close()
                    ' The converter reads the temp file, so what the stream still buffers is written first.
                    m_fileStream.Flush()
                    ' A stream that ends short of its announced length lost its connection as well.
                    If Not m_stopped AndAlso m_httpResponse.ContentLength > 0 AndAlso m_downloadedBytes < m_totalBytes Then
                        Log("Connection lost at " & m_downloadedBytes.ToString() & " bytes", enumLogType.LOG_ERROR)
                        Continue For
                    End If

                    If Not m_stopped Then
                        '' ''# convert
                        Try
                            ' A file that appeared with the same name while downloading is avoided
                            ' by renaming the output through GetNoDuplicateName.
                            If File.Exists(OutputFile) Then
                                m_eventArgs.OutputFile = CommUtilities.Utils.GetNoDuplicateName(OutputFile)
                            End If
                            If File.Exists(TempFile) Then
                                ChangeState(enumDownloadState.STATE_PROCESSING)
                                ' Reads the temp file and writes OutputFile. Completion, temp file
                                ' removal and the COMPLETED state come through
                                ' _onConvertStateChanged.
                                Dim fileConverter As New Converter(TempFile, m_eventArgs.OutputFile, OutputFormat, OutputQuality, "")
                                m_converter = fileConverter
                                AddHandler fileConverter.onConvertStateChanged, AddressOf _onConvertStateChanged
                                AddHandler fileConverter.onConvertProgressChanged, AddressOf _onConvertProgressChanged
                                Log(String.Format("Processing downloaded file: {0}, {1}", OutputFormat, OutputQuality.ToString()))
                                fileConverter.StartConvert(True, False)
                                '' '' '' add id3tag (not when a pause stopped the converter)
                                Try
                                    If Not m_stopped AndAlso File.Exists(m_eventArgs.OutputFile) Then
                                        Dim tag3 As New Zenvitor.Utils.ID3.ID3Tag()
                                        ' Without a given title, the tag uses the output file name
                                        ' without its extension.
                                        If String.IsNullOrWhiteSpace(m_eventArgs.ID3Title) Then m_eventArgs.ID3Title = Path.GetFileNameWithoutExtension(m_eventArgs.OutputFile)
                                        Dim coverImage As System.Drawing.Image = Nothing
                                        If Not String.IsNullOrWhiteSpace(m_eventArgs.ID3CoverUrl) Then
                                            ' The cover is cached under a hash of its own URL, and
                                            ' the next line reads it back with that same key.
                                            ' Without a cover URL, the page thumbnail saved
                                            ' earlier is used.
                                            Me.SaveThumbnail(m_eventArgs.ID3CoverUrl, m_eventArgs.ID3CoverUrl)
                                            coverImage = GetThumbnailImage(m_eventArgs.ID3CoverUrl)
                                        Else
                                            coverImage = GetThumbnailImage(m_eventArgs.Url)
                                        End If
                                        If coverImage IsNot Nothing Then tag3.Pictures = New System.Drawing.Image() {coverImage}
                                        tag3.Title = m_eventArgs.ID3Title
                                        tag3.Performer = m_eventArgs.ID3Artist
                                        ' The artist fills both the performer and the album artist
                                        ' fields.
                                        tag3.AlbumArtist = m_eventArgs.ID3Artist
                                        tag3.Album = m_eventArgs.ID3Album
                                        If Zenvitor.Utils.ID3.Tag.SaveTag(m_eventArgs.OutputFile, tag3) Then
                                            Log(String.Format("Write ID3 Tag: {0}, {1}, {2}", tag3.Title, tag3.Performer, tag3.Album))
                                        Else
                                            Log(String.Format("Write ID3 Tag: Flase", tag3.Title, tag3.Performer, tag3.Album), enumLogType.LOG_ERROR)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Log("Write ID3 Tag: " + ex.ToString(), enumLogType.LOG_ERROR)
                                End Try
                            Else
                                Me.m_eventArgs.ErrorMessage = "File doesn't exist"
                                Log("The temp file doesn't exit", enumLogType.LOG_ERROR)
                                ChangeState(enumDownloadState.STATE_ERROR)
                            End If
                        Catch ex As Exception
                            Log(ex.ToString(), enumLogType.LOG_ERROR)
                            m_eventArgs.ErrorMessage = ex.ToString()
                            ChangeState(enumDownloadState.STATE_ERROR)
                        End Try
                        ' After the conversion step no further attempt is made, whether the
                        ' conversion succeeded or failed.
                        Exit For
                    End If
                Catch ex As Exception
                    ' A pause aborts the thread and lands here. The flag keeps that abort from
                    ' showing up as an error state.
                    If Not m_stopped Then
                        m_eventArgs.ErrorMessage = ex.ToString()
                        ChangeState(enumDownloadState.STATE_ERROR)
                    End If
                    Log(ex.ToString(), enumLogType.LOG_ERROR)
                Finally
                    If m_fileStream IsNot Nothing Then
                        m_fileStream.Close()
                    End If
                End Try
            Next
        Catch ex As Exception
            Log(ex.ToString(), enumLogType.LOG_ERROR)
        Finally
            ' Also after a pause, which aborts the thread anywhere in an attempt.
            If m_fileStream IsNot Nothing Then m_fileStream.Close()
        End Try
        ' Every attempt failed (no media info, no response, a bad URL, a connection lost midway).
        If Not m_stopped AndAlso (m_eventArgs.State = enumDownloadState.STATE_CONNECTION OrElse m_eventArgs.State = enumDownloadState.STATE_DOWNLOADING) Then
            m_eventArgs.ErrorMessage = "No attempt got the whole media"
            ChangeState(enumDownloadState.STATE_ERROR)
        End If
    End Sub

    ''' <summary>
    ''' Maps converter results to download states. Converter states other than error and completed
    ''' are ignored.
    ''' </summary>
    Private Sub _onConvertStateChanged(sender As Converter, e As ConverterEventArgs)
        Select Case e.State
            Case enumConvertState.STATE_ERROR
                ' A converter stopped by PauseDownload ends in an error that isn't one.
                If Not m_stopped Then ChangeState(enumDownloadState.STATE_ERROR)
            Case enumConvertState.STATE_COMPLETED
                '' delete temp file
                Try
                    ' A temp file that can't be deleted is left behind without any report.
                    File.Delete(Me.TempFile)
                Catch ex As Exception
                End Try
                ' COMPLETED is set first, which stops the timer and sends the final full download
                ' progress. The sound and the 100 convert progress follow.
                ChangeState(enumDownloadState.STATE_COMPLETED)
                '' play sound
                If PlaySoundWhenDownloadCompleted Then
                    My.Computer.Audio.Play(My.Resources.download_complete, AudioPlayMode.Background)
                End If
                RaiseEvent onConvertProgressChanged(Me, 100)
        End Select
    End Sub

    Private Sub _onConvertProgressChanged(sender As Converter, e As ConverterEventArgs)
        RaiseEvent onConvertProgressChanged(Me, e.Progress)
    End Sub

    ''' <summary>
    ''' The flag is set before Abort so the worker's catch blocks don't report the abort as an error
    ''' state. The temp file stays on disk for ResumeDownload; a conversion under way is stopped and
    ''' its unfinished output removed.
    ''' </summary>
    Public Sub PauseDownload()
        Try
            ' Before any StartDownload call there is no thread, so a pause does nothing and the
            ' state doesn't change.
            If Not m_thread Is Nothing Then
                m_stopped = True
                ' Abort raises ThreadAbortException inside the worker. Log filters that text, and
                ' the worker's Finally closes the file stream.
                m_thread.Abort()
                If m_eventArgs.State = enumDownloadState.STATE_PROCESSING AndAlso m_converter IsNot Nothing Then
                    m_converter.StopConvert()
                    ' Only the unfinished output is removed. The temp file stays, so a later
                    ' resume starts from its length.
                    File.Delete(OutputFile)
                End If
                ChangeState(enumDownloadState.STATE_PAUSED)
                Log("# Paused #")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the full worker again on a new thread. It finds the existing temp file and sends a
    ''' Range request from its length.
    ''' </summary>
    Public Sub ResumeDownload()
        Log("# Resume #")
        Me.StartDownload()
    End Sub

    ''' <summary>
    ''' The cache name is a hash of the second argument, the page URL, not of the image URL. An
    ''' existing file is reused without downloading, and a failed download leaves ThumbnailPath
    ''' unchanged.
    ''' </summary>
    Private Sub SaveThumbnail(ThumbnailUrl As String, VideoUrl As String)
        Try
            Dim filename As String = CommUtilities.Utils.MD5(VideoUrl, 32) + ".jpg"
            Dim thumbnailPath As String = IO.Path.Combine(Config.DownloadImageCacheDir, filename)
            If File.Exists(thumbnailPath) Then
                m_eventArgs.ThumbnailPath = thumbnailPath
            Else
                Try
                    Dim client As New System.Net.WebClient()
                    client.DownloadFile(ThumbnailUrl, thumbnailPath)
                    If File.Exists(thumbnailPath) Then
                        m_eventArgs.ThumbnailPath = thumbnailPath
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same hash naming as SaveThumbnail. Bitmap.FromFile keeps the file locked until the
    ''' returned image is disposed.
    ''' </summary>
    Public Shared Function GetThumbnailImage(VideoUrl As String) As System.Drawing.Image
        Try
            Dim filename As String = CommUtilities.Utils.MD5(VideoUrl, 32) + ".jpg"
            Dim thumbnailPath As String = IO.Path.Combine(Config.DownloadImageCacheDir, filename)
            If File.Exists(thumbnailPath) Then
                Return DirectCast(System.Drawing.Bitmap.FromFile(thumbnailPath), System.Drawing.Bitmap)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the cached path, or an empty string when no thumbnail has been saved for that URL.
    ''' </summary>
    Public Shared Function GetThumbnailFilename(VideoUrl As String) As String
        Try
            Dim filename As String = CommUtilities.Utils.MD5(VideoUrl, 32) + ".jpg"
            Dim thumbnailPath As String = IO.Path.Combine(Config.DownloadImageCacheDir, filename)
            If File.Exists(thumbnailPath) Then
                Return thumbnailPath
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return String.Empty
    End Function

#End Region

#Region "Helper"

    ''' <summary>
    ''' Shared by all instances and keyed by page URL. Each value pairs the info with the time it
    ''' was stored, and expired entries are never removed.
    ''' </summary>
    Private Shared m_youtubeCacheInfo As New Dictionary(Of String, KeyValuePair(Of VideoInfo, DateTime))
    Private Shared Sub addYouTubeCacheInfo(pageUrl As String, info As VideoInfo)
        Try
            If m_youtubeCacheInfo Is Nothing Then
                m_youtubeCacheInfo = New Dictionary(Of String, KeyValuePair(Of VideoInfo, DateTime))
            End If
            ' An existing key is overwritten, which renews its time.
            Dim value As New KeyValuePair(Of VideoInfo, DateTime)(info, Now())
            If m_youtubeCacheInfo.ContainsKey(pageUrl) Then
                m_youtubeCacheInfo(pageUrl) = value
            Else
                m_youtubeCacheInfo.Add(pageUrl, value)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    Private Shared Function getYouTubeCacheInfo(pageUrl As String) As VideoInfo
        Try
            If Not m_youtubeCacheInfo Is Nothing AndAlso m_youtubeCacheInfo.ContainsKey(pageUrl) Then
                Dim item As KeyValuePair(Of VideoInfo, DateTime) = m_youtubeCacheInfo(pageUrl)
                Dim value As VideoInfo = item.Key, dateTime1 As DateTime = item.Value
                ' An entry is valid for 1800 seconds, which is 30 minutes. Math.Abs also treats a
                ' stored time in the future as a distance, so a clock set back doesn't make an
                ' entry valid forever.
                If Math.Abs(DateDiff(DateInterval.Second, dateTime1, Now())) < 1800 Then
                    Return value
                End If
                ' An expired entry returns Nothing, so the caller fetches fresh info.
                Return Nothing
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function

#End Region

End Class
