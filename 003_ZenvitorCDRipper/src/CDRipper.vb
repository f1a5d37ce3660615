' Wraps the recorder library's CD support behind one shared class that lists drives, reads track
' lists, rips tracks to compressed or WAV files, and looks up album data and cover art. Init runs
' once: it starts the recording system and CD monitoring, subscribes to the recorder's events,
' asks for the CDDB server list and starts a one-second timer. StartRip configures the encoder,
' queues tracks and starts the rip. Progress comes back through the recorder's event handlers,
' which update one shared CDRipperEventArgs instance and re-raise it as onRipping. CDDB lookups
' finish in CddbAlbumInfoAvailable, unless the timer reports a timeout first; cover art is then
' searched for on a background worker.
Imports System.IO
Imports AudioSoundRecorder

Public Class CDRipper
    ''' <summary>
    ''' All events are Shared, so subscribers attach to the class itself; each is raised from inside
    ''' a recorder or timer callback, never directly by a public method except StartRip's failure
    ''' path.
    ''' </summary>
    Public Shared Event onCDPlayerStatusChanged(ByVal Device As DeviceInfo, ByVal IsReady As Boolean)
    Public Shared Event onRipping(ByVal e As CDRipperEventArgs)
    Public Shared Event onCddbInfoAvailable(ByVal Info As CDRipperCddbInfo, ByVal Device As DeviceInfo)
    Public Shared Event onCddbServersAvailable(ByVal Available As Boolean)
    Public Shared Event onCddbCDCoverAvailable(ByVal Device As DeviceInfo, ByVal CoverImage As System.Drawing.Image)

    ''' <summary>
    ''' Always raises the same m_eventArgs object, so subscribers see fields left over from earlier
    ''' events, such as ErrorMessage or OutputFolder, unless a later step overwrites them.
    ''' </summary>
    Private Shared Sub fireRippingEvent()
        RaiseEvent onRipping(m_eventArgs)
    End Sub

    ''' <summary>
    ''' Created by Init and mutated in place by StartRip and every ripping handler; it stays Nothing
    ''' until Init has run.
    ''' </summary>
    Private Shared m_eventArgs As CDRipperEventArgs = Nothing

    ''' <summary>
    ''' A new array is built on each read; WMA is offered only when the recorder reports it can
    ''' encode WMA.
    ''' </summary>
    Public Shared ReadOnly Property OutputFormats As String()
        Get
            If Recorder.IsWmaAvailable Then
                Return New String() {"MP3", "AAC", "OGG", "WMA", "FLAC", "WAV"}
            Else
                Return New String() {"MP3", "AAC", "OGG", "FLAC", "WAV"}
            End If
        End Get
    End Property

    ''' <summary>
    ''' The position of each name matters: StartRip maps index 0 (High) to quality 2, index 1 to 1
    ''' and index 2 (Low) to 0.
    ''' </summary>
    Public Shared ReadOnly Property AudioQualitys As String()
        Get
            Return New String() {"High", "Standard", "Low"}
        End Get
    End Property

    ''' <summary>
    ''' When False, StartRip passes each output path through the shared no-duplicate-name helper
    ''' instead of writing to the plain name.
    ''' </summary>
    Public Shared Property OverwriteFile() As Boolean = False
    ''' <summary>
    ''' Compares case-insensitively after trimming, so " WAV " also returns False; WAV and WMA are
    ''' the two formats for which StartRip sets no quality-dependent option.
    ''' </summary>
    Public Shared Function HasQualityChoose(Format As String) As Boolean
        If Format.ToLower().Trim() = "wav" Then
            Return False
        End If

        If Format.ToLower().Trim() = "wma" Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Guards the one-time setup in Init so recorder events are subscribed only once and only one
    ''' timer is started.
    ''' </summary>
    Private Shared m_inited As Boolean = False


    ''' <summary>
    ''' GetDevices calls this lazily, but StartRip does not, and it writes into m_eventArgs, so Init
    ''' must run before StartRip; repeat calls only replace m_eventArgs.
    ''' </summary>
    Public Shared Sub Init()
        ' Sits outside the guard, so every call discards the previous progress state and gives
        ' subscribers a fresh object.
        m_eventArgs = New CDRipperEventArgs

        If Not m_inited Then
            Recorder.InitRecordingSystem()

            'Enable cd auto detect
            'Cd devices detection: we need this "to use" CD recording/ripping commands
            Recorder.EnableCdMonitor(True)

            'CDDB handling: we support only "server list" and "remote"
            AddHandler Recorder.CddbServersListAvailable, AddressOf CddbServersListAvailable
            ' Album lookups requested by FetchCDDBInfo end here, whether they succeed or fail.
            AddHandler Recorder.CddbAlbumInfoAvailable, AddressOf CddbAlbumInfoAvailable
            ' Drive readiness changes reach CdPlayerStatusChanged, which ignores them while a rip
            ' is running.
            AddHandler Recorder.CdPlayerStatusChanged, AddressOf CdPlayerStatusChanged


            'CD ripping
            If True Then
                'Song ripping automation
                AddHandler Recorder.CdRippingAutomationStarted, AddressOf CdRippingAutomationStarted
                ' Per-track progress, which fills TrackIndex and TrackPercent.
                AddHandler Recorder.CdRippingPercentage, AddressOf CdRippingPercentage
                ' Whole-job progress, which fills TotalPercent.
                AddHandler Recorder.CdRippingAutomationTotalPerc, AddressOf CdRippingAutomationTotalPerc
                ' End of the job, which clears IsRipping and reports Completed.
                AddHandler Recorder.CdRippingAutomationStopped, AddressOf CdRippingAutomationStopped
            End If

            ' m_cddb_server_available stays False until CddbServersListAvailable runs, so before
            ' then track titles fall back to "Track NN" and FetchCDDBInfo does nothing.
            Recorder.CddbRequestServersList()

            'Start CDDB info fetch timer
            m_cddb_timer = New System.Windows.Forms.Timer
            ' A 1000 ms interval makes each tick one second, which is the unit of
            ' FetchCDDBInfoTimeOut and FetchCDDBInfoSecondsUsed; a Windows Forms timer ticks on
            ' the thread that owns a message loop.
            m_cddb_timer.Interval = 1000
            AddHandler m_cddb_timer.Tick, AddressOf CddbTimerTick
            m_cddb_timer.Start()

            ' Set last, so an exception earlier in the block leaves the class uninitialised and
            ' the next Init call retries the whole setup.
            m_inited = True
        End If


    End Sub

    ''' <summary>
    ''' Rebuilt by GetDevices; Nothing when no drive is found. The timer and the status handler walk
    ''' this array, so devices that GetDevices has not listed never time out or change status.
    ''' </summary>
    Private Shared m_devices As DeviceInfo() = Nothing
    Private Shared m_cddb_server_available As Boolean = False
    Private Shared m_cddb_timer As System.Windows.Forms.Timer = Nothing

    ''' <summary>
    ''' Linear search on the recorder's drive index; returns Nothing when the index is unknown or
    ''' GetDevices has not run yet.
    ''' </summary>
    Friend Shared Function GetDeviceByIndex(index As Integer) As DeviceInfo
        If m_devices IsNot Nothing Then
            For Each dev As DeviceInfo In m_devices
                If dev.Index = index Then
                    Return dev
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Each call creates new DeviceInfo objects, so fetch flags, counters and status held by
    ''' objects from an earlier call are no longer tracked. With zero drives it returns Nothing, not
    ''' an empty array.
    ''' </summary>
    Public Shared Function GetDevices() As DeviceInfo()
        If Not m_inited Then
            Init()
        End If

        m_devices = Nothing

        Dim cnt As Integer = Recorder.GetCdDriveCount
        Dim lst As New List(Of DeviceInfo)
        For i As Integer = 0 To cnt - 1
            ' Letters are stored in upper case; CdPlayerStatusChanged lowers both sides before
            ' comparing.
            Dim l As String = Recorder.GetCdDriveLetter(i).ToUpper()
            Dim s As String = Recorder.GetCdDriveDesc(i)
            lst.Add(New DeviceInfo With {.Index = i, .Letter = l, .Desc = s})
        Next

        If lst.Count > 0 Then
            m_devices = lst.ToArray()
        End If

        Return m_devices
    End Function

    ''' <summary>
    ''' A missing device is reported as Busy, so callers treat it as unusable rather than getting an
    ''' exception.
    ''' </summary>
    Public Shared Function DetectDeviceState(Device As DeviceInfo) As enumCdStatus
        If Device IsNot Nothing Then
            Return Recorder.GetCdStatus(Device.Index)
        Else
            Return enumCdStatus.Busy
        End If
    End Function

    ''' <summary>
    ''' True only when the recorder returns NO_ERROR_Recording; any other code or a missing device
    ''' gives False.
    ''' </summary>
    Public Shared Function OpenDoor(Device As DeviceInfo) As Boolean
        If Device IsNot Nothing Then
            Return Recorder.PerformActionOnCd(Device.Index, enumCdActions.Eject) = enumErrorCodes.NO_ERROR_Recording
        Else
            Return False
        End If
    End Function

    Public Shared Function CloseDoor(Device As DeviceInfo) As Boolean
        If Device IsNot Nothing Then
            Return Recorder.PerformActionOnCd(Device.Index, enumCdActions.Load) = enumErrorCodes.NO_ERROR_Recording
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Set by the ripping event handlers rather than by StartRip; while True, drive status changes
    ''' are ignored.
    ''' </summary>
    Public Shared Property IsRipping As Boolean = False


    Private Shared m_deviceStateList As New List(Of String)
    ''' <summary>
    ''' Track numbers are 1-based. For example, a disc with 3 tracks and no CDDB servers yields
    ''' indices 1 to 3 titled "Track 01" to "Track 03". Device must not be Nothing, and a disc with
    ''' no tracks gives Nothing instead of an empty array.
    ''' </summary>
    Public Shared Function GetTracks(Device As DeviceInfo) As TrackInfo()
        Dim CdNumTracks As Integer = Recorder.GetCdNumTracks(Device.Index)
        If CdNumTracks > 0 Then
            Dim tracks As New List(Of TrackInfo)

            For k As Integer = 1 To CdNumTracks

                'next line needs to be executed AFTER GetCdNumTracks()
                Dim cdtrackdur As Integer = Recorder.GetCdTrackDuration(Device.Index, k)
                ' Duration stays in seconds for calculation, and the formatted string is stored
                ' alongside it for display.
                Dim cdTrackdurs As String = Zenvitor.CommUtilities.Utils.FormatTimeFromSecond2String(cdtrackdur, False)

                ' GetCdTitle may return an empty string on error, so Trim is safe here and the
                ' title can end up empty.
                Dim title As String = GetCdTitle(Device.Index, k).Trim()
                Dim path As String = Recorder.GetCdTrackPathname(Device.Index, k)

                tracks.Add(New TrackInfo With {.Index = k, .Title = title, .Duration = cdtrackdur, .Path = path, .DurationString = cdTrackdurs})
            Next

            Return tracks.ToArray()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses the CDDB title when servers are known and the title is non-empty; otherwise it builds a
    ''' two-digit name, e.g. track 7 gives "Track 07" and track 12 gives "Track 12". An exception is
    ''' logged and gives an empty string.
    ''' </summary>
    Private Shared Function GetCdTitle(CdIndex As Integer, TrackIndex As Integer) As String
        Try
            If m_cddb_server_available Then
                Dim CdTrackTitle As String = Recorder.CddbGetTrackTitle(CdIndex, TrackIndex)

                If Not String.IsNullOrEmpty(CdTrackTitle) Then
                    Logger.Log.i(String.Format("CDIndex:{0}, TrackIndex:{1}, Ttile:{2}", CdIndex, TrackIndex, CdTrackTitle))
                    Return CdTrackTitle
                End If
            End If

            If TrackIndex < 10 Then
                Return "Track 0" & TrackIndex
            Else
                Return "Track " & TrackIndex
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Failures are never thrown to the caller: they are reported by setting State to Failed with
    ''' an ErrorMessage and raising onRipping. The order matters: encoder settings must be set
    ''' before CdRippingAutomationInit, tracks must be added after it, and the event fields must be
    ''' filled before CdRippingAutomationExec so that handlers raised during the run can read them.
    ''' </summary>
    Public Shared Sub StartRip(Device As DeviceInfo, Tracks() As TrackInfo, OutputFormat As String, OutputQuality As String, OutputFolder As String, RipType As enumRipType, InterTrackSilence As Integer)
        Dim err As enumErrorCodes = enumErrorCodes.NO_ERROR_Recording

        ' Reset at the start so that a failure raised below carries Failed and not the state of a
        ' previous rip.
        m_eventArgs.State = enumRipState.Waitting

        ' The empty-list check runs before any folder is created or the recorder is touched.
        If Tracks Is Nothing OrElse Tracks.Length = 0 Then
            m_eventArgs.State = enumRipState.Failed
            m_eventArgs.ErrorMessage = "The tracks is null"

            fireRippingEvent()
            Return
        End If

        ' CreateDirectory also creates any missing parent folders.
        If Not Directory.Exists(OutputFolder) Then
            Directory.CreateDirectory(OutputFolder)
        End If

        m_eventArgs.OutputFolder = OutputFolder


        'Setup recording settings

        ' A quality name offered by AudioQualitys becomes the number the cases below match.
        If Array.IndexOf(AudioQualitys, OutputQuality) >= 0 Then OutputQuality = CStr(2 - Array.IndexOf(AudioQualitys, OutputQuality))
        'Setup encoding settings (if any)
        OutputFormat = OutputFormat.ToLower.Trim()
        With Recorder

            ' Only lower-case names reach here; a format not listed matches no case and leaves the
            ' recorder's previous ripping format in place.
            Select Case OutputFormat
                Case "mp3"
                    .EncodeFormats.ForCdRipping = enumEncodingFormats.MP3
                    RecAudio.Recorder.EncodeFormats.MP3.EncodeMode = AudioSoundRecorder.enumMp3EncodeModes.VBR
                    ' OutputQuality now holds "2", "1" or "0"; for example "Standard" is at index
                    ' 1, giving 2 - 1 = 1, which selects the Std preset. Any value matching no
                    ' case keeps the preset from the previous rip.
                    Select Case OutputQuality
                        Case 2 'High
                            RecAudio.Recorder.EncodeFormats.MP3.Preset = AudioSoundRecorder.enumMp3EncodePresets.Q_160_to_210_VbrVeryHighQ
                        Case 1 'Std
                            RecAudio.Recorder.EncodeFormats.MP3.Preset = AudioSoundRecorder.enumMp3EncodePresets.Q_120_to_150_VbrMediumQ
                        Case 0 'Low
                            RecAudio.Recorder.EncodeFormats.MP3.Preset = AudioSoundRecorder.enumMp3EncodePresets.Q_115_to_135_VbrLowQ
                    End Select
                Case "ogg"
                    .EncodeFormats.ForCdRipping = enumEncodingFormats.OGG
                    .EncodeFormats.OGG.EncodeMode = enumOggEncodeModes.VBR
                    Select Case OutputQuality
                        Case 2 'High
                            ' The OGG quality value rises with the chosen level: 10, 7 or 4.
                            .EncodeFormats.OGG.Quality = 10
                        Case 1 'Std
                            .EncodeFormats.OGG.Quality = 7
                        Case 0 'Low
                            .EncodeFormats.OGG.Quality = 4
                    End Select
                ' WMA and WAV are given only the container format; the quality choice is not
                ' applied, which matches HasQualityChoose.
                Case "wma"
                    .EncodeFormats.ForCdRipping = enumEncodingFormats.WMA
                Case "aac"
                    .EncodeFormats.ForCdRipping = enumEncodingFormats.AAC
                    .EncodeFormats.AAC.EncodeMode = enumAacEncodeModes.VBR
                    Select Case OutputQuality
                        Case 2 'High
                            .EncodeFormats.AAC.Quality = 300
                        Case 1 'Std
                            .EncodeFormats.AAC.Quality = 200
                        Case 0 'Low
                            .EncodeFormats.AAC.Quality = 100
                    End Select
                Case "wav"
                    .EncodeFormats.ForCdRipping = enumEncodingFormats.PCM
                Case "flac"
                    .EncodeFormats.ForCdRipping = enumEncodingFormats.FLAC
                    Select Case OutputQuality
                        Case 2 'High
                            .EncodeFormats.FLAC.EncodeMode = enumFLACEncodeModes.Entropy_High
                        Case 1 'Std
                            .EncodeFormats.FLAC.EncodeMode = enumFLACEncodeModes.Entropy_Medium
                        Case 0 'Low
                            .EncodeFormats.FLAC.EncodeMode = enumFLACEncodeModes.Entropy_Low
                    End Select
            End Select
        End With

        'Perform ripping
        Dim single_map_output_path As String = ""
        Dim is_ripping_to_single_file As Boolean = False
        ' In single-file mode all tracks are joined into one file named from the current time,
        ' e.g. folder "out" with mp3 gives "out\single-<time>.mp3".
        If RipType = enumRipType.SingleFile Then
            is_ripping_to_single_file = True
            single_map_output_path = Path.Combine(OutputFolder, String.Format("single-{0}.{1}", Zenvitor.CommUtilities.Utils.GetFilenameFromTime(False, ""), OutputFormat))
            If Not OverwriteFile Then
                single_map_output_path = Zenvitor.CommUtilities.Utils.GetNoDuplicateName(single_map_output_path)
            End If
        Else
            ' In per-track mode the caller's silence value is replaced by 1000 before it is passed
            ' to the recorder.
            InterTrackSilence = 1000
        End If


        ' single_map_output_path is still empty in per-track mode, because each track receives its
        ' own path below.
        err = Recorder.CdRippingAutomationInit(Device.Index, is_ripping_to_single_file, InterTrackSilence, single_map_output_path)
        If err <> enumErrorCodes.NO_ERROR_Recording Then
            m_eventArgs.State = enumRipState.Failed
            m_eventArgs.ErrorMessage = err.ToString & ": " & Recorder.LastError
            fireRippingEvent()

            Return
        End If

        ' Tracks are queued in the order of the array, not sorted by index.
        For Each tr As TrackInfo In Tracks
            ' The file name comes from the track title with invalid characters replaced, e.g.
            ' "AC/DC" gives "AC_DC.mp3"; in single-file mode this path is built but not used.
            single_map_output_path = Path.Combine(OutputFolder, String.Format("{0}.{1}", ToFileName(tr.Title), OutputFormat))

            If Not OverwriteFile Then
                single_map_output_path = Zenvitor.CommUtilities.Utils.GetNoDuplicateName(single_map_output_path)
            End If

            If is_ripping_to_single_file Then
                Recorder.CdRippingAutomationTrackAdd(tr.Index, "")
            Else
                Recorder.CdRippingAutomationTrackAdd(tr.Index, single_map_output_path)
            End If

        Next

        ' Filled before Exec so the Started, Percentage and Stopped handlers raise events that
        ' already name the device, format and rip type.
        m_eventArgs.RipType = RipType
        m_eventArgs.Device = Device
        m_eventArgs.OutputFormat = OutputFormat

        ' Only a failure to start is reported here; later progress and completion arrive through
        ' the automation event handlers.
        err = Recorder.CdRippingAutomationExec()
        If err <> enumErrorCodes.NO_ERROR_Recording Then
            m_eventArgs.State = enumRipState.Failed
            m_eventArgs.ErrorMessage = err.ToString & ": " & Recorder.LastError

            fireRippingEvent()
        End If

    End Sub

    ''' <summary>
    ''' Replaces each character that the platform forbids in file names with an underscore, e.g.
    ''' "a:b?" gives "a_b_". Null or empty input is returned unchanged.
    ''' </summary>
    Private Shared Function ToFileName(name As String) As String
        If String.IsNullOrEmpty(name) Then
            Return name
        End If

        Dim invalid As Char() = Path.GetInvalidFileNameChars()
        Dim chars As Char() = name.ToCharArray()
        For i As Integer = 0 To chars.Length - 1
            If Array.IndexOf(invalid, chars(i)) >= 0 Then
                chars(i) = "_"c
            End If
        Next

        Return New String(chars)
    End Function

    Public Shared Sub StopRip()
        ' The recorder does the stopping; IsRipping and the Completed state are updated later by
        ' CdRippingAutomationStopped.
        Recorder.CdRippingStop()
    End Sub

    ''' <summary>
    ''' Without servers it returns without raising any event, so a caller waiting for
    ''' onCddbInfoAvailable gets nothing. Otherwise it marks the device as fetching so the timer can
    ''' time it out, and the answer arrives in CddbAlbumInfoAvailable.
    ''' </summary>
    Public Shared Sub FetchCDDBInfo(dev As DeviceInfo, Optional timeout As Integer = 30)
        If Not m_cddb_server_available Then
            Return
        End If

        dev.FetchCDDBInfoTimeOut = timeout
        dev.IsFetchingCDDBInfo = True

        Recorder.CddbRequestAlbumInfo(dev.Index, 0)
    End Sub

    ''' <summary>
    ''' Counts one second per tick for each device that is still fetching. FetchCDDBInfoSecondsUsed
    ''' is reset only on timeout; starting from 0 with a timeout of 30, ticks 1 to 31 raise it to 31
    ''' and tick 32 raises TimeOut. Clearing IsFetchingCDDBInfo stops further counting for that
    ''' device.
    ''' </summary>
    Private Shared Sub CddbTimerTick(sender As Object, e As EventArgs)
        Try
            If m_devices IsNot Nothing Then
                For Each dev As DeviceInfo In m_devices
                    If dev.IsFetchingCDDBInfo Then
                        If dev.FetchCDDBInfoSecondsUsed > dev.FetchCDDBInfoTimeOut Then
                            dev.FetchCDDBInfoSecondsUsed = 0
                            dev.IsFetchingCDDBInfo = False
                            Logger.Log.w(String.Format("Fetch CDDB info time out -> {0}:{1} ({2})", dev.Index, dev, dev.FetchCDDBInfoTimeOut))

                            RaiseEvent onCddbInfoAvailable(New CDRipperCddbInfo With {.State = enumCDDBInfoState.TimeOut}, dev)
                        Else
                            dev.FetchCDDBInfoSecondsUsed += 1
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any positive server count enables CDDB titles and album lookups; zero disables them again.
    ''' </summary>
    Private Shared Sub CddbServersListAvailable(ByVal sender As Object, ByVal e As AudioSoundRecorder.CddbServersListAvailableEventArgs)
        m_cddb_server_available = e.nServersCount > 0

        Logger.Log.i(String.Format("Count: {0}", e.nServersCount))
        RaiseEvent onCddbServersAvailable(m_cddb_server_available)
    End Sub

    ''' <summary>
    ''' The device is looked up by the recorder's drive index; if it is not in m_devices, the first
    ''' line inside the Try fails and the Catch raises Failed with a Nothing device.
    ''' </summary>
    Private Shared Sub CddbAlbumInfoAvailable(ByVal sender As Object, ByVal e As AudioSoundRecorder.CddbInfoEventArgs)

        Dim dev As DeviceInfo = GetDeviceByIndex(e.nCdDriveIndex)

        Try
            ' Cleared first so the timer stops counting toward a timeout once any answer arrives.
            dev.IsFetchingCDDBInfo = False

            If e.bSuccess Then
                Dim info As New CDRipperCddbInfo

                info.State = enumCDDBInfoState.Success
                ' The four fields are read one by one from the recorder's cache for this drive,
                ' after bSuccess confirms the lookup.
                info.AlbumTitle = Recorder.CddbGetAlbumInfo(e.nCdDriveIndex, enumCddbAlbumInfo.AlbumTitle)
                info.AlbumArtist = Recorder.CddbGetAlbumInfo(e.nCdDriveIndex, enumCddbAlbumInfo.ArtistName)
                info.AlbumGenre = Recorder.CddbGetAlbumInfo(e.nCdDriveIndex, enumCddbAlbumInfo.Genre)
                info.AlbumYear = Recorder.CddbGetAlbumInfo(e.nCdDriveIndex, enumCddbAlbumInfo.Year)

                RaiseEvent onCddbInfoAvailable(info, dev)

                ' Started after the info event, so subscribers get the album text before any
                ' cover, which arrives later from another thread.
                FetchCDCover(dev, info)
                Logger.Log.i(String.Format("({0}: {1}) -> {2}", dev.Index, dev.ToString(), info.ToString.Replace(vbCrLf, ", ")))
            Else
                Logger.Log.i(String.Format("{0}: {1} null", dev.Index, dev.ToString()))
                RaiseEvent onCddbInfoAvailable(New CDRipperCddbInfo With {.State = enumCDDBInfoState.Failed}, dev)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
            RaiseEvent onCddbInfoAvailable(New CDRipperCddbInfo With {.State = enumCDDBInfoState.Failed}, dev)
        End Try
    End Sub

    ''' <summary>
    ''' Any download error returns an empty string, which callers treat as "try the next address".
    ''' </summary>
    Private Shared Function GetHtml(url As String) As String
        Try
            Dim wc As New Net.WebClient
            Dim html As String = wc.DownloadString(url)

            Return html
        Catch ex As Exception

        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' True only when the Uri constructor accepts the string, which requires an absolute address;
    ''' null, empty or relative strings give False.
    ''' </summary>
    Private Shared Function IsValidUrl(url As String) As Boolean
        If Not String.IsNullOrEmpty(url) Then

            Try
                Dim uri As New Uri(url)

                Return True
            Catch ex As Exception
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Tries four image-search queries, from title, artist and "album" down to the title alone, and
    ''' stops at the first one whose image downloads and loads. The cover event is raised on the
    ''' worker's thread-pool thread, so UI subscribers must marshal back to their own thread.
    ''' Nothing is raised when the title is empty or every attempt fails.
    ''' </summary>
    Private Shared Sub FetchCDCover(dev As DeviceInfo, info As CDRipperCddbInfo)
        Try
            Dim bw As New System.ComponentModel.BackgroundWorker
            AddHandler bw.DoWork, Sub(s, e)
                                      If Not String.IsNullOrEmpty(info.AlbumTitle) Then
                                          Dim urls As New List(Of String)
                                          ' Spaces in the title become "+" before escaping, so
                                          ' they act as query separators.
                                          urls.Add(String.Format("http://www.bing.com/images/async?q={0}&async=content&first=0&count=1&qft=+filterui:imagesize-medium", Uri.EscapeUriString(String.Format("{0}+{1}+album", info.AlbumTitle.Replace(" ", "+"), info.AlbumArtist))))
                                          urls.Add(String.Format("http://www.bing.com/images/async?q={0}", Uri.EscapeUriString(String.Format("{0}+{1}+album", info.AlbumTitle.Replace(" ", "+"), info.AlbumArtist))))
                                          urls.Add(String.Format("http://www.bing.com/images/async?q={0}", Uri.EscapeUriString(String.Format("{0}+{1}", info.AlbumTitle.Replace(" ", "+"), info.AlbumArtist))))
                                          urls.Add(String.Format("http://www.bing.com/images/async?q={0}", Uri.EscapeUriString(String.Format("{0}", info.AlbumTitle.Replace(" ", "+")))))

                                          For Each u In urls
                                              Dim html As String = GetHtml(u)
                                              If Not String.IsNullOrEmpty(html) Then
                                                  ' The three patterns narrow step by step: a src
                                                  ' attribute with an http value, then its quoted
                                                  ' text, then the text without the quotes.
                                                  Dim img As String = Zenvitor.CommUtilities.Utils.RegexGet(html, New String() {"src[\w\._]+=""http.*?""", """.*?""", "[^""]+"}, True)
                                                  ' The address is taken from HTML, where "&" is
                                                  ' written as "&amp;", so it is decoded before
                                                  ' download.
                                                  img = img.Replace("&amp;", "&")

                                                  If IsValidUrl(img) Then
                                                      Dim wc As New Net.WebClient

                                                      ' A random name in the temp folder keeps concurrent
                                                      ' or repeated fetches from overwriting each other's
                                                      ' file.
                                                      Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "zenvitor.cd.ripper.cover_" + System.IO.Path.GetRandomFileName()) + ".jpg"

                                                      Try
                                                          wc.DownloadFile(img, path)

                                                          If File.Exists(path) Then
                                                              ' Image.FromFile keeps the file open for as long as
                                                              ' the image exists, so the temp file cannot be
                                                              ' deleted while a subscriber holds it.
                                                              Dim ig As System.Drawing.Image = System.Drawing.Image.FromFile(path)
                                                              RaiseEvent onCddbCDCoverAvailable(dev, ig)

                                                              ' Leaves the whole DoWork lambda, so no further
                                                              ' queries are tried once a cover is delivered.
                                                              Return
                                                          End If
                                                      Catch ex As Exception

                                                      End Try
                                                  End If
                                              End If
                                          Next
                                      End If
                                  End Sub

            ' Returns immediately; all network work happens on the worker.
            bw.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    '''''''''''''''''''''''''
    ' Event Handlers (Cd ripping)
    Private Shared Sub CdPlayerStatusChanged(ByVal sender As Object, ByVal e As CdPlayerStatusChangedEventArgs)
        ' Ignored while ripping. Otherwise each device in m_devices whose letter starts with a
        ' current drive letter (compared in lower case) takes the event's status, and
        ' onCDPlayerStatusChanged fires only when that status differs from the stored one.
        Try
            If IsRipping Then
                Return
            End If

            Dim cnt As Integer = Recorder.GetCdDriveCount

            For i As Integer = 0 To cnt - 1
                Dim l As String = Recorder.GetCdDriveLetter(i).ToLower()
                ' Drives reporting no letter are skipped, since an empty string would match every
                ' device letter.
                If String.IsNullOrEmpty(l) Then
                    Continue For
                End If

                Dim s As String = Recorder.GetCdDriveDesc(i)

                If m_devices IsNot Nothing Then
                    For Each dev As DeviceInfo In m_devices
                        If dev.Letter.ToLower.StartsWith(l) Then
                            ' Only ReadyToRocknRoll counts as ready; every other status gives
                            ' IsReady False.
                            Dim b As Boolean = e.nStatus = AudioSoundRecorder.enumCdStatus.ReadyToRocknRoll
                            If dev.Status <> e.nStatus Then
                                dev.Status = e.nStatus
                                dev.IsReady = b

                                RaiseEvent onCDPlayerStatusChanged(dev, b)
                            End If

                            ' Leaves only the inner device loop, so the outer loop still checks
                            ' the remaining drives.
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reports Waitting again when the job actually starts, and sets IsRipping so drive status
    ''' events are ignored from now on.
    ''' </summary>
    Private Shared Sub CdRippingAutomationStarted(ByVal sender As Object, ByVal e As CdPlayerEventArgs)
        Try
            IsRipping = True

            m_eventArgs.State = enumRipState.Waitting

            fireRippingEvent()

            Return
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' TrackIndex and TrackPercent describe only the current track; TotalPercent keeps the last
    ''' value from the total-progress handler.
    ''' </summary>
    Private Shared Sub CdRippingPercentage(ByVal sender As Object, ByVal e As AudioSoundRecorder.CdRippingPercEventArgs)
        Try
            IsRipping = True

            m_eventArgs.State = enumRipState.Ripping
            m_eventArgs.TrackIndex = e.nCdTrackIndex
            m_eventArgs.TrackPercent = e.nCdRippingPercentage

            fireRippingEvent()

            Return
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers this one has no Try, so an exception thrown by a subscriber is
    ''' passed back to the recorder's event call.
    ''' </summary>
    Private Shared Sub CdRippingAutomationTotalPerc(ByVal sender As Object, ByVal e As AudioSoundRecorder.CdRippingAutomationTotalPercEventArgs)
        IsRipping = True

        m_eventArgs.State = enumRipState.Ripping
        m_eventArgs.TotalPercent = e.nPercentage

        fireRippingEvent()
    End Sub

    ''' <summary>
    ''' Every stop notification reports Completed with TotalPercent 100; nothing is read from the
    ''' event's arguments.
    ''' </summary>
    Private Shared Sub CdRippingAutomationStopped(ByVal sender As Object, ByVal e As AudioSoundRecorder.CdRippingAutomationStoppedEventArgs)
        Try
            IsRipping = False

            m_eventArgs.State = enumRipState.Completed
            m_eventArgs.TotalPercent = 100

            fireRippingEvent()

            Return
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

End Class
