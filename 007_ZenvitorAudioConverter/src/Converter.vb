'IMPORTS
Imports System.IO
Imports System.Threading
Imports Zenvitor.CommUtilities.Utils
Imports Zenvitor.Utils.ID3

''' <summary>
''' 音频转换类
''' </summary>
Public Class Converter
    ''' <summary>
    ''' Each read builds a new array, so a caller can change the result without affecting later
    ''' reads.
    ''' </summary>
    Public Shared ReadOnly Property OutputFormats As String()
        Get
            Return New String() {"MP3", "MP2", "M4A", "WMA", "AAC", "AC3", "FLAC", "WAV"}
        End Get
    End Property
    ''' <summary>
    ''' A new array on each read; get_audio_bitrate turns the High, Standard and Low levels into
    ''' 320, 128 and 96 kbit/s.
    ''' </summary>
    Public Shared ReadOnly Property OutputQuality As String()
        Get
            Return New String() {"High", "Standard", "Low"}
        End Get
    End Property

    ''' <summary>
    ''' 获取本地文件
    ''' </summary>
    ''' <param name="FormatDescription"></param>
    ''' <returns></returns>
    ''' <remarks>可能有异常，请自行捕获</remarks>
    Public Shared Function GetLocalFiles(Optional FormatDescription As String = "") As String()
        ' FormatDescription is not read, and the filter always comes from Config.AllMediaFilter.
        ' The result is the chosen paths, or Nothing when the dialog is cancelled or throws; a
        ' thrown exception is logged here, not passed on.
        Try
            Dim dlgOpenFile = New System.Windows.Forms.OpenFileDialog
            dlgOpenFile.Filter = Config.AllMediaFilter
            dlgOpenFile.Multiselect = True
            If (dlgOpenFile.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                Return dlgOpenFile.FileNames
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' 获得媒体信息
    ''' </summary>
    ''' <param name="Files"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMediaInfos(Files As String()) As MediaInfo()
        ' Any exception is swallowed and gives Nothing, as does a Nothing input. An input with no
        ' usable files gives an empty array.
        Try
            If (Files IsNot Nothing) Then
                Dim lsMediaInfo As New List(Of MediaInfo)
                Dim inf As MediaInfo
                For Each file In Files
                    inf = MediaInfo.GetInfo(file)
                    ' Files that GetInfo could not open, or whose duration rounds to 0 seconds,
                    ' are dropped; for example, a 400 ms clip gives CInt(0.4) = 0 and is skipped.
                    If inf IsNot Nothing AndAlso inf.Duration > 0 Then lsMediaInfo.Add(inf)
                Next
                Return lsMediaInfo.ToArray
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' ffmpeg进程
    ''' </summary>
    ''' <remarks></remarks>
    Private m_process As Process = Nothing
    ''' <summary>
    ''' 转换的文件列表
    ''' </summary>
    ''' <remarks></remarks>
    Private m_files As String() = Nothing
    ''' <summary>
    ''' 转换线程
    ''' </summary>
    ''' <remarks></remarks>
    Private m_thread As Thread = Nothing
    ''' <summary>
    ''' This one payload object is changed in place and passed with every event, so handlers should
    ''' read its values during the event rather than keep the reference.
    ''' </summary>
    Private m_eventArgs As ConverterEventArgs = Nothing
    ''' <summary>
    ''' 转换停止
    ''' </summary>
    ''' <remarks></remarks>
    Private m_stopped As Boolean = False

    '转换信息改变时触发该事件
    Public Event onConvertStateChanged(sender As Converter, e As ConverterEventArgs)
    '转换进度改变时触发该事件
    Public Event onConvertProgressChanged(sender As Converter, e As ConverterEventArgs)

    ''' <summary>
    ''' Sets up a one-file conversion. StartConvert takes the single-file path only when FileName
    ''' and OutputFile are set, as here, and MergeFiles is False.
    ''' </summary>
    Public Sub New(InputFile As String, OutputFile As String, OutputFormat As String, Quality As Zenvitor.AudioConverter.enumOutputQuality, Optional AdditionalArgs As String = "")
        m_eventArgs = New ConverterEventArgs
        Dim dir = Path.GetDirectoryName(OutputFile)
        If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
        m_eventArgs.OutputFormat = OutputFormat
        m_eventArgs.Quality = Quality
        m_eventArgs.FileName = InputFile
        m_eventArgs.OutputFile = OutputFile
        m_eventArgs.MergeFiles = False
        m_eventArgs.AdditionalArgs = AdditionalArgs
    End Sub
    ''' <summary>
    ''' Sets up a batch: each input goes to OutputDir, or with MergeFiles the inputs are joined into
    ''' one file. OutputTempFormat starts equal to OutputFormat, and start_convert_files may switch
    ''' it to mp3.
    ''' </summary>
    Public Sub New(InputFiles As String(), OutputDir As String, OutputFormat As String, Quality As Zenvitor.AudioConverter.enumOutputQuality, MergeFiles As Boolean, Optional AdditionalArgs As String = "")
        m_eventArgs = New ConverterEventArgs
        If Not Directory.Exists(OutputDir) Then Directory.CreateDirectory(OutputDir)
        m_files = InputFiles
        m_eventArgs.OutputFormat = OutputFormat
        m_eventArgs.OutputTempFormat = OutputFormat
        m_eventArgs.Quality = Quality
        m_eventArgs.OutputDir = OutputDir
        m_eventArgs.MergeFiles = MergeFiles
        m_eventArgs.AdditionalArgs = AdditionalArgs
    End Sub

    'CONFIG
    Private _AudioChannel As Integer = 2
    ''' <summary>
    ''' Passed to ffmpeg as -ac (default 2). Arguments are built when each process starts, so set
    ''' this before StartConvert.
    ''' </summary>
    Public Property AudioChannel As Integer
        Get
            Return _AudioChannel
        End Get
        Set(value As Integer)
            _AudioChannel = value
        End Set
    End Property

    Private _AudioSamplingRate As Integer = 44100
    ''' <summary>
    ''' Passed to ffmpeg as -ar, in Hz.
    ''' </summary>
    Public Property AudioSamplingRate As Integer
        Get
            Return _AudioSamplingRate
        End Get
        Set(value As Integer)
            _AudioSamplingRate = value
        End Set
    End Property

    ''' <summary>
    ''' 开始转换
    ''' </summary>
    ''' <param name="WaitForExit">同步线程等到转换完成才返回</param>
    ''' <remarks></remarks>
    Public Sub StartConvert(Optional WaitForExit As Boolean = False, Optional CopyID3Tags As Boolean = False)
        ' Resets per-run values so the instance can be started again; m_stopped must be cleared
        ' before the worker first checks it.
        m_stopped = False
        m_eventArgs.CopyID3Tags = CopyID3Tags
        m_eventArgs.IsMerging = False
        m_eventArgs.CurrentSeconds = 0
        m_eventArgs.TotalSeconds = 0
        m_eventArgs.Progress = 0
        ' With the batch constructor, FileName is empty on a first start, so the batch branch
        ' runs.
        If Not String.IsNullOrEmpty(m_eventArgs.FileName) AndAlso Not String.IsNullOrEmpty(m_eventArgs.OutputFile) AndAlso Not m_eventArgs.MergeFiles Then
            '转换单个文件
            If WaitForExit Then
                start_convert_file()
            Else
                m_thread = New Thread(AddressOf start_convert_file)
                m_thread.Start()
            End If
        Else
            '转换多个文件
            If WaitForExit Then
                start_convert_files()
            Else
                m_thread = New Thread(AddressOf start_convert_files)
                m_thread.Start()
            End If
        End If
    End Sub
    ''' <summary>
    ''' 停止转换
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StopConvert()
        ' The flag is set first, so start_convert_files returns after its current file. Killing
        ' ffmpeg releases the worker's blocking WaitForExit.
        m_stopped = True
        Try
            ' HasExited throws InvalidOperationException when no process was ever started, so that
            ' case is ignored.
            If m_process IsNot Nothing AndAlso Not m_process.HasExited Then
                m_process.Kill()
            End If
        Catch ex As InvalidOperationException
        End Try
        Try
            If m_thread IsNot Nothing AndAlso m_thread.IsAlive Then
                m_thread.Abort()
            End If
        Catch ex As Exception
        End Try
        ' STATE_STOPPED is raised on the caller's thread, whether or not a conversion was running.
        UpdateState(enumConvertState.STATE_STOPPED)
    End Sub
    '获得参数
    Private Function get_audio_bitrate() As String
        ' Quality becomes an ffmpeg -ab option; for example, Standard gives " -ab 128k ". An
        ' unmatched quality leaves it empty, so no bitrate is passed.
        Dim rate As String = ""
        Select Case m_eventArgs.Quality
            Case enumOutputQuality.High
                rate = String.Format(" -ab {0}k ", 320)
            Case enumOutputQuality.Standard
                rate = String.Format(" -ab {0}k ", 128)
            Case enumOutputQuality.Low
                rate = String.Format(" -ab {0}k ", 96)
        End Select
        '无损音频格式
        Select Case m_eventArgs.OutputFormat.ToLower
            ' These formats drop the bitrate; for example, High with flac returns "" instead of "
            ' -ab 320k ".
            Case "wav", "ogg", "flac"
                rate = ""
        End Select
        Return rate
    End Function
    '单文件，多输出 合并
    Private Sub start_convert_files()
        Try
            Dim audio_rate As String = get_audio_bitrate()
            Dim output_temp_files As New List(Of String)
            ' The temp folder path is always computed, but the folder is created only when
            ' merging.
            Dim output_dir As String = Path.Combine(m_eventArgs.OutputDir, "temp_" + GetFilenameFromTime(True, ""))

            If m_eventArgs.MergeFiles Then
                UpdateState(enumConvertState.STATE_MERGEING)
                If Not Directory.Exists(output_dir) Then Directory.CreateDirectory(output_dir)
                ' 没有合并的 mp3，acc，wma，wav，flac
                If {"aac", "m4a", "wma", "wav", "flac"}.ToList.IndexOf(m_eventArgs.OutputFormat.ToLower.Trim) <> -1 Then '合并的时候可以才mp3 可以转换 aac

                    ' For these targets each input is first converted to mp3, so the pieces can be
                    ' joined with concat and -acodec copy. start_merge_files then re-encodes the
                    ' joined mp3 into the requested format. A merge to mp3, mp2 or ac3 keeps that
                    ' format throughout.
                    m_eventArgs.OutputTempFormat = "mp3"
                End If
            End If
            UpdateState(enumConvertState.STATE_CONVERTING)
            For Each file In m_files
                m_eventArgs.FileName = file
                ' A new process per file, wired to OutputDataHandler, which turns its console
                ' lines into progress.
                m_process = CreateProcess()
                ' Raised for each file after FileName changes, so listeners see which input is
                ' current.
                UpdateState(enumConvertState.STATE_CONVERTING)

                'OUTPUT FILE
                Dim outfile As String = ""
                If m_eventArgs.MergeFiles Then
                    ' Merge pieces get time-based names inside the temp folder. Their join order
                    ' comes from output_temp_files, not from these names. Apostrophes are removed
                    ' from names on both paths.
                    Dim str As String = String.Format("{0}.{1}", GetFilenameFromTime(True, ""), m_eventArgs.OutputTempFormat.ToLower).Replace("'", "")
                    outfile = Path.Combine(output_dir, str)
                Else
                    ' Outside a merge the input's base name is kept with the new extension; for
                    ' example, song.flac converted to mp3 gives song.mp3 in OutputDir, adjusted by
                    ' GetNoDuplicateName.
                    Dim str As String = String.Format("{0}.{1}", Path.GetFileNameWithoutExtension(file), m_eventArgs.OutputTempFormat.ToLower).Replace("'", "")
                    outfile = GetNoDuplicateName(Path.Combine(m_eventArgs.OutputDir, str))
                End If

                Dim f_fotmat As String = ""
                ' aac output is written in an mp4 container through -f mp4.
                If m_eventArgs.OutputTempFormat.ToLower = "aac" Then
                    f_fotmat = " -f mp4 "

                End If
                'ARGUMENT
                Dim arg As String = String.Format("-i ""{0}"" {1} -ac {2} -ar {3} {4} -vn {5} -y ""{6}""", file, audio_rate, Me.AudioChannel, Me.AudioSamplingRate, m_eventArgs.AdditionalArgs, f_fotmat, outfile)
                With m_process
                    .StartInfo.Arguments = arg
                    .Start()
                    ' Both redirected pipes are read asynchronously, and ffmpeg's Duration and
                    ' size= lines arrive on the error stream, which OutputDataHandler parses.
                    .BeginOutputReadLine()
                    .BeginErrorReadLine()
                    .WaitForExit()

                    ' On success, a merge piece is only queued for joining, while a standalone
                    ' output gets tags. Either way OutputFile is updated and COMPLETED is raised,
                    ' so a batch raises COMPLETED once for each successful file.
                    If (.ExitCode = 0) Then
                        If m_eventArgs.MergeFiles Then
                            output_temp_files.Add(outfile)

                        Else
                            '更新id3信息
                            writeID3Tag(file, outfile)

                        End If

                        m_eventArgs.OutputFile = outfile
                        UpdateState(enumConvertState.STATE_COMPLETED)
                    Else
                        ' A failed file does not end the batch. In a merge, the failed piece is
                        ' simply left out of the joined file.
                        UpdateState(enumConvertState.STATE_ERROR)
                    End If
                End With
                m_process.Dispose()


                ' Checked only after a file finishes, so a stop request ends the loop before any
                ' merge starts.
                If m_stopped Then Return
            Next

            If m_eventArgs.MergeFiles Then
                start_merge_files(output_temp_files, output_dir)
            End If

        Catch ex As Exception
            ' An exception here ends the whole batch without raising STATE_ERROR; only the log
            ' records it.
            Logger.Log.e(ex)
        End Try
    End Sub

    '单文件，单输出
    Private Sub start_convert_file()
        Try
            ' Runs one ffmpeg process for the constructor's FileName and OutputFile, with the same
            ' argument layout as the batch path.
            m_process = CreateProcess()
            UpdateState(enumConvertState.STATE_CONVERTING)
            Dim audio_rate = get_audio_bitrate()

            Dim f_fotmat As String = ""
            If m_eventArgs.OutputTempFormat.ToLower = "aac" Then
                f_fotmat = " -f mp4 "

            End If
            'ARGUMENT
            Dim arg As String = String.Format("-i ""{0}"" {1} -ac {2} -ar {3} {4} -vn {5} -y ""{6}""", m_eventArgs.FileName, audio_rate, Me.AudioChannel, Me.AudioSamplingRate, m_eventArgs.AdditionalArgs, f_fotmat, m_eventArgs.OutputFile)
            With m_process
                .StartInfo.Arguments = arg
                .Start()
                .BeginOutputReadLine()
                .BeginErrorReadLine()
                .WaitForExit()
                ' On exit code 0, tags are copied when requested, then COMPLETED sets Progress to
                ' 100.
                If (.ExitCode = 0) Then
                    '更新id3信息
                    writeID3Tag(m_eventArgs.FileName, m_eventArgs.OutputFile)

                    UpdateState(enumConvertState.STATE_COMPLETED)
                Else
                    UpdateState(enumConvertState.STATE_ERROR)
                End If
            End With
            m_process.Dispose()
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

    End Sub

    ''' <summary>
    ''' 合并文件
    ''' </summary>
    ''' <param name="files"></param>
    ''' <remarks></remarks>
    Private Sub start_merge_files(files As List(Of String), tempDir As String)
        ' With IsMerging set, OutputDataHandler leaves TotalSeconds alone, so the total summed
        ' from the pieces below is kept. FileName is cleared because no single input is current.
        m_eventArgs.IsMerging = True
        m_eventArgs.CurrentSeconds = 0
        m_eventArgs.FileName = String.Empty
        UpdateState(enumConvertState.STATE_MERGEING)

        'AUDIO RATE
        Dim audio_rate As String = get_audio_bitrate()

        'OUTPUT FILE
        Dim outfile As String = String.Format("{0}-merge.{1}", Path.GetFileNameWithoutExtension(m_files(0).ToString), m_eventArgs.OutputFormat.ToLower)
        ' Named after the first original input; for example, a.wav merged to flac gives
        ' a-merge.flac in OutputDir.
        outfile = GetNoDuplicateName(Path.Combine(m_eventArgs.OutputDir, outfile))

        'CONCAT INPUT FILES , SET TOTAL SECONDS
        Dim inputs As String = String.Empty
        Dim total_seconds As Integer = 0
        With New List(Of MediaInfo)
            Dim inf As MediaInfo
            For Each file In files
                inf = MediaInfo.GetInfo(file)
                .Add(inf)
                ' The total is the sum of the piece durations; for example, pieces of 120 s and 95
                ' s give 215 s, against which UpdateProgress measures ffmpeg's reported time.
                total_seconds += inf.Duration
                inputs += file + "|"
            Next
        End With
        ' ffmpeg's concat protocol takes paths joined by "|". The trailing separator is trimmed,
        ' so two pieces give "p1|p2".
        inputs = inputs.Trim("|"c)
        m_eventArgs.TotalSeconds = total_seconds

        'ARGUMENT
        Dim arg As String = String.Format("-i ""concat:{0}"" {1} -acodec copy -ac {2} -ar {3} {4} -vn -y  ""{5}""", inputs, audio_rate, Me.AudioChannel, Me.AudioSamplingRate, m_eventArgs.AdditionalArgs, outfile)
        ' One Process object serves both the join and the conversion stage below.
        m_process = CreateProcess()

        'MP3 merge no need to processed twice
        Dim mergeTempFile As String = Path.Combine(tempDir, GetFilenameFromTime(True, "") & "-merge." & m_eventArgs.OutputTempFormat)
        ' Two stages run when the pieces were made as mp3 for a different target. First they are
        ' joined into an mp3 temp file in tempDir, then that file is re-encoded into the requested
        ' format.
        If m_eventArgs.OutputTempFormat.ToLower <> m_eventArgs.OutputFormat.ToLower Then
            'MERGE ARGUMENT
            arg = String.Format("-i ""concat:{0}"" -acodec copy -y ""{1}""", inputs, mergeTempFile)
            With m_process
                .StartInfo.Arguments = arg
                ' The error stream is not redirected for the join, so no progress is parsed during
                ' it. The flag is restored after Start, so the next Start of this object reports
                ' progress again.
                .StartInfo.RedirectStandardError = False
                .Start()
                '不显示信息
                .WaitForExit()
                Dim code = .ExitCode
                .StartInfo.RedirectStandardError = True
            End With

            'CONVERT ARGUMENT
            Dim f_fotmat As String = ""
            If m_eventArgs.OutputFormat.ToLower = "aac" Then
                f_fotmat = " -f mp4 "
            End If
            arg = String.Format("-i ""{0}"" {1} -ac {2} -ar {3} {4} -vn {5} -y  ""{6}""", mergeTempFile, audio_rate, Me.AudioChannel, Me.AudioSamplingRate, m_eventArgs.AdditionalArgs, f_fotmat, outfile)
        End If


        ' Starts the process with the final arguments. For a one-stage merge this is the only run,
        ' and the concat join itself.
        With m_process
            .StartInfo.Arguments = arg
            .Start()
            .BeginOutputReadLine()
            .BeginErrorReadLine()
            .WaitForExit()
            If (.ExitCode = 0) Then
                '更新id3信息
                writeID3Tag(m_files(0), outfile)
                m_eventArgs.OutputFile = outfile
                UpdateState(enumConvertState.STATE_COMPLETED)
            Else
                UpdateState(enumConvertState.STATE_ERROR)
            End If
        End With
        m_process.Dispose()
        ' Deletes the temp folder with all pieces and the joined temp file; a failed delete is
        ' ignored.
        Try
            If Directory.Exists(tempDir) Then
                Directory.Delete(tempDir, True)
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' 更、添加新的id3信息到输出文件
    ''' </summary>
    ''' <param name="input_file"></param>
    ''' <param name="output_file"></param>
    ''' <remarks></remarks>
    Private Sub writeID3Tag(input_file As String, output_file As String)
        Try
            ' Runs only when StartConvert asked for tags. An empty title falls back to the input's
            ' base name, so track01.wav gives track01, and an empty album or album artist becomes
            ' Unknown. Errors are logged, so a tag failure never changes a completed state.
            If m_eventArgs.CopyID3Tags Then
                Dim tagInfo As ID3Tag = Tag.GetTag(input_file, True)
                '复制信息
                If tagInfo Is Nothing Then tagInfo = New ID3Tag
                If String.IsNullOrWhiteSpace(tagInfo.Title) Then tagInfo.Title = Path.GetFileNameWithoutExtension(input_file)
                If String.IsNullOrWhiteSpace(tagInfo.Album) Then tagInfo.Album = "Unknown"
                If String.IsNullOrWhiteSpace(tagInfo.AlbumArtist) Then tagInfo.AlbumArtist = "Unknown"

                Tag.SaveTag(output_file, tagInfo)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)

        End Try
    End Sub

    '保存进度
    Private Sub OutputDataHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs)
        Try
            If (Not String.IsNullOrEmpty(outLine.Data)) Then
                ' Lines are lowercased, so the prefix tests below are matched in lowercase.
                Dim str As String = outLine.Data.ToString.Trim.ToLower
                If str.StartsWith("duration") Then '获得转换信息
                    ' Outside a merge, TotalSeconds comes from ffmpeg's own duration line, with
                    ' the hh:mm:ss part matched and converted to seconds.
                    If Not m_eventArgs.IsMerging Then
                        '总时长和进度
                        With RegexGet(str, "\d+:+[\d\:]+", True)
                            If (Not String.IsNullOrEmpty(.ToString)) Then
                                Dim dTmp = FormatTimeFromString2Second(.ToString)
                                If IsNumeric(dTmp) Then m_eventArgs.TotalSeconds = dTmp
                            End If
                        End With
                    End If
                    '更新进度
                    UpdateProgress()
                End If

                If str.StartsWith("size") Then '获得转换信息
                    ' The position comes from time=hh:mm:ss in a progress line. When no colon form
                    ' is present, the digits after time= are used as seconds directly.
                    Dim ct = RegexGet(RegexGet(str, "time=\d+:+[\d\:]+", True), "\d+:+[\d\:]+", True)
                    If String.IsNullOrEmpty(ct) Then
                        ct = RegexGet(RegexGet(str, "time=\d+", True), "\d+", True)
                    Else
                        ct = FormatTimeFromString2Second(ct)
                    End If
                    If Not String.IsNullOrEmpty(ct) Then
                        If IsNumeric(ct) Then
                            m_eventArgs.CurrentSeconds = ct
                        End If
                        UpdateProgress()
                    End If
                End If
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub
    '更新状态 包括进度条
    Private Sub UpdateState(state As enumConvertState)
        m_eventArgs.State = state
        ' COMPLETED forces Progress to 100 and raises a progress event before the state event, so
        ' listeners see a full bar even if the last parsed time fell short of the total.
        If state = enumConvertState.STATE_COMPLETED Then
            m_eventArgs.Progress = 100
            RaiseEvent onConvertProgressChanged(Me, m_eventArgs)
        End If
        RaiseEvent onConvertStateChanged(Me, m_eventArgs)
    End Sub
    '更新进度
    Private Sub UpdateProgress()
        Dim p = 0
        If m_eventArgs.TotalSeconds > 0 Then
            ' A zero total leaves progress at 0. Because p is an Integer, the two-place result is
            ' rounded again to a whole number; for example, 100 of 300 s gives 33.33 and then 33.
            p = Math.Round(CInt(m_eventArgs.CurrentSeconds) / CInt(m_eventArgs.TotalSeconds) * 100, 2)
        End If
        'prog数字
        m_eventArgs.Progress = p
        RaiseEvent onConvertProgressChanged(Me, m_eventArgs)
    End Sub
    '创建进程
    Private Function CreateProcess() As Process
        ' Runs the configured ffmpeg from the application's startup folder with no window. Both
        ' streams are redirected, as the asynchronous readers need, and both feed the same
        ' handler.
        Dim p As New Process
        With p.StartInfo
            .FileName = Config.ffmpegName
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardError = True
            .CreateNoWindow = True
            .WorkingDirectory = System.Windows.Forms.Application.StartupPath '指定ffmpeg路径
        End With
        AddHandler p.OutputDataReceived, AddressOf OutputDataHandler
        AddHandler p.ErrorDataReceived, AddressOf OutputDataHandler
        Return p
    End Function

End Class
