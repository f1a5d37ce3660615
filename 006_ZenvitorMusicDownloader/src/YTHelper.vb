' Runs an external helper executable to read its version and to dump a video's metadata as JSON,
' and keeps that helper updated in the background. Update starts a thread that first installs any
' pending ".update" file. Otherwise it queries the update server with the current version,
' downloads the offered file, checks its MD5 and version, and copies it into the shared location.
' Every GetInfo overload funnels into one private method that builds the command line, runs the
' helper synchronously and maps the JSON line from stdout into a VideoInfo. Event handlers collect
' process output into fields that are read after WaitForExit.
Imports System.Text
Imports System.IO
Imports System.Net
Imports Zenvitor.CommUtilities
Imports Zenvitor.CommUtilities.Download.Helpers
Imports System.Timers

Class YTHelper

    ''' <summary>
    ''' The two GetParent calls climb past the version and product folders of the per-user
    ''' application data path. This places the helper above this app's own versioned folders.
    ''' </summary>
    Private Shared commDirFile As String = Directory.GetParent(Directory.GetParent(Application.UserAppDataPath).ToString()).ToString() & "\ZenvitorVideoHelper.dll"
    ''' <summary>
    ''' Staging name for a new helper that could not replace the live file yet. The next startUpdate
    ''' run moves it into place.
    ''' </summary>
    Private Shared commDirUpdateFile As String = commDirFile & ".update"
    ''' <summary>
    ''' These instance fields hold the last non-empty stdout and stderr lines of the most recent
    ''' GetInfo run on this instance.
    ''' </summary>
    Dim m_jsonOutput As String = Nothing
    Dim m_errorOutput As String = Nothing
    Private Shared m_timer As System.Timers.Timer
    ''' <summary>
    ''' Raw version text of the last executable probed by GetVersion.
    ''' </summary>
    Friend Shared YTVersion As String = ""

    Private Shared m_updateID As String = ""
    Private Shared m_updateUrl As String = ""
    Private Shared m_updateMD5 As String = ""
    Private Shared m_updateTempFile As String = ""
    ''' <summary>
    ''' Numeric version of the installed helper, compared with the downloaded file's version.
    ''' </summary>
    Private Shared m_currentVersion As UInt32 = 0

    ''' <summary>
    ''' Prefers the shared copy, which updates replace, and falls back to the configured file when
    ''' no shared copy exists.
    ''' </summary>
    Friend Shared ReadOnly Property YouTubeDLFile As String
        Get
            Dim Result As String
            Dim dllFile As String = Config.VideoHelperFile
            If File.Exists(commDirFile) Then
                Result = commDirFile
            Else
                Result = dllFile
            End If
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Runs the executable with "--version" and concatenates the first three dotted parts into a
    ''' number, so "1.10.3" becomes 1103. Returns 0 when nothing usable is printed, when fewer than
    ''' three parts exist, or when the process fails, because every exception is swallowed.
    ''' </summary>
    Private Shared Function GetVersion(ByVal exeFile) As UInt32
        Try
            Dim Args As String = "--version"
            Dim p As New Process()
            With p.StartInfo
                .FileName = exeFile
                .UseShellExecute = False
                .RedirectStandardOutput = True
                .RedirectStandardError = True
                .CreateNoWindow = True
                .Arguments = Args
                .WorkingDirectory = Application.StartupPath
            End With
            ' Both streams feed the same handler, which keeps only the last non-empty line, so
            ' that line is the one parsed below.
            AddHandler p.OutputDataReceived, AddressOf GetVersionOutputDataHandler
            AddHandler p.ErrorDataReceived, AddressOf GetVersionOutputDataHandler
            p.Start()
            p.PriorityClass = ProcessPriorityClass.High
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            ' The parameterless WaitForExit also waits for the asynchronous readers to drain, so
            ' m_versionOutput is complete when read below.
            p.WaitForExit()
            p.Dispose()

            ' Keeps only a run of digits and dots from the line, dropping surrounding text.
            m_versionOutput = Utils.RegexGet(m_versionOutput, "[\d\.]+", True)
            YTVersion = m_versionOutput

            If m_versionOutput <> "" Then
                Dim vArr() As String = m_versionOutput.Split(".".ToCharArray)
                Return UInt32.Parse(vArr(0) & vArr(1) & vArr(2))
            End If
        Catch ex As Exception

        End Try
        Return 0
    End Function

    Private Shared m_versionOutput As String = ""
    Private Shared Sub GetVersionOutputDataHandler(ByVal sendingProcess As Object, ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(outLine.Data) Then
            m_versionOutput = outLine.Data.ToString().Trim
        End If
    End Sub

    ''' <summary>
    ''' Returns at once. The whole update runs on a separate thread, and all its errors are
    ''' swallowed there.
    ''' </summary>
    Public Shared Sub Update()
        Dim thread As New System.Threading.Thread(AddressOf startUpdate)
        thread.Start()
    End Sub

    Private Shared Sub startUpdate()
        ' A file staged by an earlier run is moved into place first, and this run then ends
        ' without contacting the server. If the move fails, the normal check proceeds.
        If File.Exists(commDirUpdateFile) Then
            Try
                If File.Exists(commDirFile) Then
                    File.Delete(commDirFile)
                End If
                File.Move(commDirUpdateFile, commDirFile)
                Return
            Catch ex As Exception
            End Try
        End If
        Try
            m_currentVersion = GetVersion(YouTubeDLFile)
            ' With no readable version (0), no update is requested.
            If m_currentVersion > 0 Then
                Dim versionurl As String = "https://support.example/update/video-downoloader-helper/video-downloader-update.php?id=" & m_currentVersion
                Dim str As String = New System.Net.WebClient().DownloadString(versionurl)
                ' Only a reply containing the expected root element is parsed; anything else is
                ' ignored.
                If str.Contains("<zenvitor>") AndAlso str.Contains("</zenvitor>") Then
                    Dim xml As New Xml.XmlDocument
                    ' With no resolver, loading does not fetch external DTDs or entities.
                    xml.XmlResolver = Nothing
                    xml.Load(Utils.GetStreamFromString(str))
                    Dim node As Xml.XmlNode = xml.SelectSingleNode("/zenvitor")
                    ' The id, url and md5 child elements must all exist. A missing one throws, and
                    ' the catch ends the update quietly.
                    m_updateID = node("id").InnerText
                    m_updateUrl = node("url").InnerText
                    m_updateMD5 = node("md5").InnerText
                    DownloadUpdateFile()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub DownloadUpdateFile()
        Try
            Dim wc As New System.Net.WebClient()
            ' GetTempFileName creates an empty file to reserve a unique name. That file is deleted
            ' and the name reused with ".exe" appended, so the download can be run for the version
            ' probe.
            Dim tempBase As String = System.IO.Path.GetTempFileName()
            File.Delete(tempBase)
            m_updateTempFile = tempBase & ".exe"
            wc.DownloadFile(m_updateUrl, m_updateTempFile)
            ' The download is discarded unless the server sent an MD5 and the file's hex hash
            ' equals it, ignoring case and surrounding spaces.
            If String.IsNullOrEmpty(m_updateMD5) OrElse Not String.Equals(GetFileMD5(m_updateTempFile), m_updateMD5.Trim(), StringComparison.OrdinalIgnoreCase) Then
                File.Delete(m_updateTempFile)
                Return
            End If
            ' Only a strictly newer version is installed; an equal or older file is deleted.
            If (GetVersion(m_updateTempFile) > m_currentVersion) Then
                Try
                    ' File.Copy without overwrite throws if the live file already exists, which
                    ' sends control to the staging path below.
                    File.Copy(m_updateTempFile, commDirFile)
                    File.Delete(m_updateTempFile)
                Catch ex As Exception
                    ' Stages the new file under the ".update" name. A timer then retries every
                    ' three seconds to move the temp download over the live file.
                    File.Copy(m_updateTempFile, commDirUpdateFile)
                    m_timer = New System.Timers.Timer
                    m_timer.Interval = 3000
                    AddHandler m_timer.Elapsed, AddressOf updateTimerTicker
                    m_timer.Start()
                End Try
            Else
                File.Delete(m_updateTempFile)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the 32-character lowercase hex MD5 of the file's contents.
    ''' </summary>
    Private Shared Function GetFileMD5(ByVal fileName As String) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Using fs As FileStream = File.OpenRead(fileName)
                Dim hash() As Byte = md5.ComputeHash(fs)
                Dim sb As New StringBuilder()
                For Each b As Byte In hash
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs on each timer interval and repeats until a move succeeds and Stop is called. A failed
    ''' attempt just waits for the next tick.
    ''' </summary>
    Private Shared Sub updateTimerTicker(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            If File.Exists(commDirFile) Then
                File.Delete(commDirFile)
            End If
            File.Move(m_updateTempFile, commDirFile)
            m_timer.Stop()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a value for a double-quoted argument under the usual Windows parsing rules.
    ''' Backslashes before a quote are doubled and the quote is escaped, so a\"b becomes a\\\"b.
    ''' Trailing backslashes are doubled so the caller's closing quote stays unescaped, so dir\
    ''' becomes dir\\.
    ''' </summary>
    Private Shared Function EscapeArgument(ByVal value As String) As String
        If value Is Nothing Then Return value
        value = System.Text.RegularExpressions.Regex.Replace(value, "(\\*)""", "$1$1\""")
        Return System.Text.RegularExpressions.Regex.Replace(value, "(\\+)$", "$1$1")
    End Function

    Private Function GetInfo(ByVal url As String, ByVal username As String, ByVal password As String, ByVal viewpassword As String) As VideoInfo
        Try
            Dim autheticStr As String = ""
            ' Credentials are added only when both username and password are non-empty. The view
            ' password is added independently of them.
            If Not String.IsNullOrEmpty(username) AndAlso Not String.IsNullOrEmpty(password) Then
                autheticStr = String.Format("--username ""{0}"" --password ""{1}""", EscapeArgument(username), EscapeArgument(password))
            End If
            If Not String.IsNullOrEmpty(viewpassword) Then
                autheticStr &= String.Format(" --video-password ""{0}""", EscapeArgument(viewpassword))
            End If
            Dim Args As String = String.Format("--dump-json --no-playlist ""{0}"" {1}", EscapeArgument(url), autheticStr)
            Dim p As New Process()
            With p.StartInfo
                .FileName = YouTubeDLFile
                .UseShellExecute = False
                .RedirectStandardOutput = True
                .RedirectStandardError = True
                .CreateNoWindow = True
                .Arguments = Args
                .WorkingDirectory = Application.StartupPath
            End With
            AddHandler p.OutputDataReceived, AddressOf GetDumpJsonOutputDataHandler
            AddHandler p.ErrorDataReceived, AddressOf GetDumpJsonErrorDataHandler
            ' Resetting before the start keeps output from an earlier call on this instance from
            ' being parsed.
            m_jsonOutput = String.Empty
            m_errorOutput = String.Empty
            p.Start()
            p.PriorityClass = ProcessPriorityClass.High
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            p.WaitForExit()
            p.Dispose()

            ' The handler keeps only the last non-empty stdout line, so the JSON must arrive on
            ' that line. The braces pattern extracts the object from it.
            Dim text As String = Utils.RegexGet(m_jsonOutput, "\{.*\}", True)
            ' Rewrites the helper's module name in the error text before it is logged.
            m_errorOutput = m_errorOutput.Replace("youtube_dl", "ZenvitorDownloder")
            If Not String.IsNullOrEmpty(text) Then
                Dim json As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(text)
                If json Is Nothing Then
                    Return Nothing
                End If
                Dim Result As New VideoInfo
                Result.Title = json("title")
                Result.SuggestedName = json("_filename")
                Result.Thumbnail = json("thumbnail")
                Result.VideoUrl = json("url")
                Result.WebpageUrl = json("webpage_url")
                Result.VideoID = json("id")
                Result.FormatName = json("format")
                Result.ExtensionName = json("ext")
                Result.Description = json("description")
                Result.Duration = json("duration")
                ' A missing "http_headers" object makes this indexing throw; the error is logged
                ' and the method returns Nothing.
                Result.UserAgent = json("http_headers")("User-Agent")
                ' Formats is set only when the JSON has a "formats" array; otherwise it keeps
                ' VideoInfo's default.
                Dim jArr As Newtonsoft.Json.Linq.JArray = json("formats")
                If jArr IsNot Nothing Then
                    Dim FormatList As New List(Of VideoFormatItem)
                    For Each o As Newtonsoft.Json.Linq.JObject In jArr
                        Dim format As New VideoFormatItem
                        format.format = o("format")
                        format.format_id = o("format_id")
                        format.format_note = o("format_note")
                        format.acodec = o("acodec")
                        format.vcodec = o("vcodec")
                        format.url = o("url")
                        format.ext = o("ext")
                        format.filesize = o("filesize")
                        format.height = o("height")
                        format.width = o("width")
                        format.abr = o("abr")
                        format.player_url = o("player_url")
                        FormatList.Add(format)
                    Next
                    Result.Formats = FormatList.ToArray
                End If
                Return Result
            Else
                ' With no JSON found, the last stderr line is logged as a warning and Nothing is
                ' returned.
                Logger.Log.w(m_errorOutput)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unused credentials are passed as empty strings, which the private method treats as absent.
    ''' </summary>
    Public Function GetInfo(ByVal url As String, ByVal username As String, ByVal password As String) As VideoInfo
        Return GetInfo(url, username, password, String.Empty)
    End Function

    Public Function GetInfo(ByVal url As String, ByVal viewpassword As String) As VideoInfo
        Return GetInfo(url, String.Empty, String.Empty, viewpassword)
    End Function

    Public Function GetInfo(ByVal url As String) As VideoInfo
        Return GetInfo(url, String.Empty, String.Empty, String.Empty)
    End Function

    ''' <summary>
    ''' Each new non-empty line replaces the previous one, so only the last line survives.
    ''' </summary>
    Private Sub GetDumpJsonOutputDataHandler(ByVal sendingProcess As Object, ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(outLine.Data) Then
            m_jsonOutput = outLine.Data.ToString().Trim
        End If
    End Sub

    Private Sub GetDumpJsonErrorDataHandler(ByVal sendingProcess As Object, ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(outLine.Data) Then
            m_errorOutput = outLine.Data.ToString().Trim
        End If
    End Sub

End Class
