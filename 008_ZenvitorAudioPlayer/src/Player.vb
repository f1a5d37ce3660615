' Plays audio through one of two engines behind a single shared interface: libZPlay for local
' files it can open, and a Windows Media Player control for streams, for some extensions and as a
' fallback. Play picks the engine. The PlayWith routines stop the other engine, then set
' m_playerType, and Pause, Resume, Stop, Seek, Volume and Mute dispatch on that field. WMP state
' changes arrive through onMediaPlayer_PlayStateChange, and a 100 ms timer polls position and
' zPlay's end of stream. Both paths end in UpdatePlayState, which raises onPlayStateChanged only
' when the state differs from the last one reported. Init must run before anything else; the
' public entry points call it while m_isInited is still false.
Imports AxWMPLib
Imports System.Timers

Public Class Player

    ''' <summary>
    ''' The error code and description passed along are the last ones stored. Nothing in this class
    ''' clears them after a later successful play, so handlers should read them only together with
    ''' STATE_ERROR.
    ''' </summary>
    Public Delegate Sub onPlayStateChangedEventHandler(state As enumPlayerState, errCode As enumPlayerErrorCode, errDesc As String)
    Public Shared Event onPlayStateChanged As onPlayStateChangedEventHandler

    ''' <summary>
    ''' Position is in whole seconds. Duration is in whole seconds for zPlay and rounded to two
    ''' decimals for WMP. Both are 0 whenever STOPPED is set.
    ''' </summary>
    Public Delegate Sub onPlayPositionChangedEventHandler(currentPosition As Double, totalDuration As Double)
    Public Shared Event onPlayPositionChanged As onPlayPositionChangedEventHandler

    ''' <summary>
    ''' Raised only from the timer while the state is BUFFERING, with the WMP control's buffering
    ''' progress.
    ''' </summary>
    Public Delegate Sub onBufferingProgressChangedEventHandler(bufferingProgress As Integer)
    Public Shared Event onBufferingProgressChanged As onBufferingProgressChangedEventHandler

    ''' <summary>
    ''' The stored volume is kept apart from mute, so unmuting restores it.
    ''' </summary>
    Private Shared m_volume As Integer = 100
    Private Shared m_mute As Boolean = False
    Private Shared m_duration As Double = 0
    Private Shared m_lastErrorDesc As String = String.Empty
    Private Shared m_lastErrorCode As enumPlayerErrorCode = enumPlayerErrorCode.ERR_NO_ERROR
    Private Shared m_playerWMP As AxWMPLib.AxWindowsMediaPlayer = Nothing
    Private Shared m_playerZPlay As libZPlay.ZPlay = Nothing
    Private Shared m_playingUrl As String = String.Empty
    ''' <summary>
    ''' Candidate URLs for WMP, with m_currentPlayIndex pointing at the one in use; a WMP stop
    ''' before playback ever started advances to the next candidate.
    ''' </summary>
    Private Shared m_urls As List(Of String) = Nothing
    Private Shared m_currentPlayIndex As Integer = 0
    ''' <summary>
    ''' Set once WMP reports playing for the current URL and reset by PlayWithWMP. While it is
    ''' false, a stop counts as a failed attempt.
    ''' </summary>
    Private Shared m_playSuccess As Boolean = False
    Private Shared m_stoppedByUser As Boolean = False
    ''' <summary>
    ''' True when Stop has already reported a WMP stop, so the wmppsStopped that WMP raises
    ''' afterwards is swallowed once.
    ''' </summary>
    Private Shared m_stopPending As Boolean = False
    Private Shared m_isInited As Boolean = False
    Private Shared m_playingStream As Integer = Integer.MinValue
    Private Shared m_dspHandle As Integer = Integer.MinValue
    ''' <summary>
    ''' Starts as zPlay, so the Volume assignment in Init goes to zPlay.
    ''' </summary>
    Private Shared m_playerType As enumPlayerType = enumPlayerType.PLAYER_ZPLAY
    Private Shared m_playerState As enumPlayerState = enumPlayerState.STATE_NONE

    Private Shared m_timer As Timers.Timer = Nothing


    Public Shared Function GetError() As String
        Return m_lastErrorDesc
    End Function


    ''' <summary>
    ''' Returns a new array copied from the list, or Nothing before any URLs have been set.
    ''' </summary>
    Public Shared ReadOnly Property Urls As String()
        Get
            If m_urls IsNot Nothing Then
                Return m_urls.ToArray()
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Shared ReadOnly Property PlayingUrl As String
        Get
            Return m_playingUrl
        End Get
    End Property

    ''' <summary>
    ''' Drops the dot, lower-cases the extension and looks it up in SupportFormats. For example,
    ''' "Song.MP3" gives "mp3" and true, and a name without an extension gives "" and false.
    ''' </summary>
    Public Shared Function IsSupportedFormat(File As String) As Boolean
        Dim ext As String = IO.Path.GetExtension(File).Replace(".", "").ToLower()
        If Array.IndexOf(SupportFormats, ext) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared ReadOnly Property SupportFormats As String()
        Get
            Return New String() {"mp2", "mp3", "m4a", "mp4", "flac", "wma", "wav", "aac", "ac3", "weba", "ogg", "oga"}
        End Get
    End Property

    Public Shared ReadOnly Property Status As enumPlayerState
        Get
            Return m_playerState
        End Get
    End Property


    Public Shared Property Volume As Integer
        Get
            Return m_volume
        End Get
        Set(value As Integer)
            ' Setting a volume also unmutes. The Mute setter runs with m_volume already updated,
            ' so zPlay's master volume takes the new value too.
            m_volume = value
            ' Change mute status
            If Mute Then
                Mute = False
            End If

            ' Engine exceptions are only logged; the stored value stays, and PlayWithWMP reapplies
            ' it later.
            Try
                Select Case m_playerType
                    Case enumPlayerType.PLAYER_ZPLAY
                        m_playerZPlay.SetPlayerVolume(m_volume, m_volume)
                    Case enumPlayerType.PLAYER_WMP
                        m_playerWMP.settings.volume = m_volume
                End Select
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
        End Set
    End Property


    Public Shared Property Mute As Boolean
        Get
            Return m_mute
        End Get
        Set(value As Boolean)
            m_mute = value
            Try
                Select Case m_playerType
                    Case enumPlayerType.PLAYER_ZPLAY
                        ' zPlay is muted by setting its master volume to 0 and unmuted by setting
                        ' it back to m_volume. For example, volume 70 muted gives 0,0 and unmuted
                        ' gives 70,70. Mute reads m_mute, which is already assigned.
                        Dim vol As Single = 0.0F
                        If Mute = False Then
                            vol = m_volume
                        End If
                        m_playerZPlay.SetMasterVolume(vol, vol)
                    Case enumPlayerType.PLAYER_WMP
                        m_playerWMP.settings.mute = value
                End Select
            Catch ex As Exception
                Logger.Log.e(ex)
            End Try
        End Set
    End Property


    Public Shared ReadOnly Property Duration As Double
        Get
            Return m_duration
        End Get
    End Property

    ''' <summary>
    ''' Initializes lazily. Returns an empty string if the control is missing or reading its version
    ''' throws.
    ''' </summary>
    Public Shared Function GetWMPVersion() As String
        Try
            If Not m_isInited Then
                Init()
            End If

            Return m_playerWMP.versionInfo

        Catch

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so the position and buffering
    ''' events fire on that thread and not on the UI thread. The timer starts even if engine
    ''' creation below fails.
    ''' </summary>
    Public Shared Sub Init()
        ' Initialize timer 
        m_timer = New Timers.Timer
        m_timer.Interval = 100
        AddHandler m_timer.Elapsed, AddressOf UpdatePlayPosition
        m_timer.Start()

        Try
            m_playerZPlay = New libZPlay.ZPlay
            m_playerWMP = WMPForm.getMediaPlayer()
            Logger.Log.i($"Windows Media Player version: {m_playerWMP.versionInfo}")
            AddHandler m_playerWMP.PlayStateChange, AddressOf onMediaPlayer_PlayStateChange
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        ' Runs after the engines exist; its own failures are logged. m_isInited is set even when
        ' engine creation threw, so Init is not retried.
        Volume = 100
        m_isInited = True
    End Sub

    ''' <summary>
    ''' Does nothing for Nothing or an empty array, and the previous list stays. Otherwise the first
    ''' URL goes to WMP, and the rest are tried in order when WMP stops before ever playing.
    ''' </summary>
    Public Shared Sub PlayUrls(urls() As String)
        If Not m_isInited Then
            Init()
        End If

        If urls IsNot Nothing AndAlso urls.Count > 0 Then
            m_urls = New List(Of String)
            m_urls.AddRange(urls)
            m_currentPlayIndex = 0
            PlayWithWMP(m_urls(0))
        End If
    End Sub


    Public Shared Function Play(url As String, Optional withPlayer As enumPlayerType = enumPlayerType.PLAYER_AUTO) As Boolean
        ' Resets the last reported state to a value no state has, so the first state of this play
        ' is always raised, even if it equals the previous play's final state.
        m_last_state = -1
        Try
            If Not String.IsNullOrEmpty(url) Then
                m_urls = New List(Of String)
                ' Set without an event. UpdatePlayState later reports it or the next state.
                m_playerState = enumPlayerState.STATE_STOPPED
                ' Test URL
                Dim uri As New Uri(url)

                If Not m_isInited Then
                    Init()
                End If
                ' A one-entry list means the WMP fallback, which needs more than one entry, has
                ' nothing to advance to.
                m_urls.Add(url)

                ' Play with ZPlay
                Select Case withPlayer
                    Case enumPlayerType.PLAYER_AUTO
                        If uri.Scheme.ToLower.Trim = "file" Then
                            ' A missing file is the player's error; no engine is tried for it.
                            If Not IO.File.Exists(uri.LocalPath) Then
                                m_lastErrorCode = enumPlayerErrorCode.ERR_FILE_DOES_NOT_EXIST
                                m_lastErrorDesc = "File doesn't exist"
                                UpdatePlayState(enumPlayerState.STATE_ERROR)
                                Return False
                            End If
                            ' The extension is taken from the URL string, not from the local path.
                            Dim ext As String = IO.Path.GetExtension(url).ToLower()
                            If (ext = ".wma" OrElse ext = ".wav" OrElse ext = ".flac" OrElse ext = ".weba" OrElse ext = ".webm" OrElse ext = ".m4a") Then
                                Return PlayWithWMP(url)
                            Else
                                If Not PlayWithZPlay(url, False) Then
                                    Return PlayWithWMP(url)
                                Else
                                    Return True
                                End If
                            End If
                        Else
                            Return PlayWithWMP(url)
                        End If
                    Case enumPlayerType.PLAYER_WMP
                        Return PlayWithWMP(url)
                    Case enumPlayerType.PLAYER_ZPLAY
                        Return PlayWithZPlay(url)
                End Select
            End If
        Catch ex As Exception
            m_lastErrorCode = enumPlayerErrorCode.ERR_EXCEPTION
            m_lastErrorDesc = ex.Message
            UpdatePlayState(enumPlayerState.STATE_ERROR)
            Logger.Log.e(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True only when playback started. On failure it stores the error, and raises it only
    ''' if fireErrorEvent is set.
    ''' </summary>
    Private Shared Function PlayWithZPlay(file As String, Optional fireErrorEvent As Boolean = True) As Boolean
        Try
            If IO.File.Exists(file) Then
                ' A play of Windows Media Player still running ends before zPlay takes over.
                If m_playerType = enumPlayerType.PLAYER_WMP Then m_playerWMP?.Ctlcontrols.stop()
                m_playingUrl = file
                m_playerType = enumPlayerType.PLAYER_ZPLAY
                m_playerZPlay.OpenFile(file, libZPlay.TStreamFormat.sfAutodetect)

                Dim pInfo As New libZPlay.TStreamInfo
                m_playerZPlay.GetStreamInfo(pInfo)
                ' Duration comes from zPlay's stream info in whole seconds.
                m_duration = pInfo.Length.sec

                If m_playerZPlay.StartPlayback() Then
                    UpdatePlayState(enumPlayerState.STATE_PLAYING)
                    Return True
                Else
                    m_lastErrorCode = enumPlayerErrorCode.ERR_INVALID_FORMAT
                    m_lastErrorDesc = "Invalid format" & vbCrLf & m_playerZPlay.GetError()
                    ' On the automatic path this stays silent, so the WMP fallback that follows
                    ' can still report success. The stored error code and description remain set.
                    If fireErrorEvent Then
                        UpdatePlayState(enumPlayerState.STATE_ERROR)
                    End If
                End If
            Else
                m_lastErrorCode = enumPlayerErrorCode.ERR_FILE_DOES_NOT_EXIST
                m_lastErrorDesc = "File doesn't exist"
                If fireErrorEvent Then
                    UpdatePlayState(enumPlayerState.STATE_ERROR)
                End If
            End If
        Catch ex As Exception
            m_lastErrorCode = enumPlayerErrorCode.ERR_EXCEPTION
            m_lastErrorDesc = ex.Message
            ' Exceptions raise the error event whatever fireErrorEvent says.
            UpdatePlayState(enumPlayerState.STATE_ERROR)
            Logger.Log.e(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True as soon as the URL is assigned. Whether playback really starts is known only
    ''' later, through PlayStateChange.
    ''' </summary>
    Private Shared Function PlayWithWMP(url As String) As Boolean
        Try
            Logger.Log.i("Play with WMP: " & url)
            m_playingUrl = url
            m_playSuccess = False
            m_stoppedByUser = False
            ' Set without an event; WMP's own state changes report progress from here.
            m_playerState = enumPlayerState.STATE_CONNECTION
            ' A zPlay play still running ends before Windows Media Player takes over.
            If m_playerType = enumPlayerType.PLAYER_ZPLAY Then m_playerZPlay?.StopPlayback()
            m_playerType = enumPlayerType.PLAYER_WMP
            m_playerWMP.URL = url
            m_timer.Start()

            ' Reassigns the stored settings to push them into the WMP control. When muted, only
            ' Mute is reapplied, because the Volume setter would unmute.
            If Mute Then
                Mute = Mute
            Else
                Volume = Volume
            End If

            Return True
        Catch ex As Exception
            m_lastErrorCode = enumPlayerErrorCode.ERR_EXCEPTION
            m_lastErrorDesc = ex.Message
            UpdatePlayState(enumPlayerState.STATE_ERROR)
            Logger.Log.e(ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' A zPlay pause is reported at once. A WMP pause is reported when the control raises
    ''' wmppsPaused. Failures are ignored.
    ''' </summary>
    Public Shared Sub Pause()
        Try
            Select Case m_playerType
                Case enumPlayerType.PLAYER_ZPLAY
                    m_playerZPlay.PausePlayback()
                    UpdatePlayState(enumPlayerState.STATE_PAUSED)
                Case enumPlayerType.PLAYER_WMP
                    m_playerWMP.Ctlcontrols.pause()
            End Select
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Acts only from PAUSED. WMP's return to playing is reported through its state event.
    ''' </summary>
    Public Shared Sub [Resume]()
        Try
            If m_playerState = enumPlayerState.STATE_PAUSED Then
                Select Case m_playerType
                    Case enumPlayerType.PLAYER_ZPLAY
                        m_playerZPlay.ResumePlayback()
                        UpdatePlayState(enumPlayerState.STATE_PLAYING)
                    Case enumPlayerType.PLAYER_WMP
                        m_playerWMP.Ctlcontrols.play()
                End Select
            End If
        Catch

        End Try
    End Sub


    Public Shared Sub [Stop]()
        ' Set first, so a stop that WMP reports during the engine calls starts no fallback either.
        m_stoppedByUser = True
        Try
            ' PlayingUrl is cleared even when nothing is playing.
            m_playingUrl = String.Empty
            If m_playerState <> enumPlayerState.STATE_STOPPED Then
                Select Case m_playerType
                    Case enumPlayerType.PLAYER_ZPLAY
                        m_playerZPlay.StopPlayback()
                        m_playerZPlay.Close()
                        UpdatePlayState(enumPlayerState.STATE_STOPPED)
                    Case enumPlayerType.PLAYER_WMP
                        ' WMP reports this stop later, when a play begun since must not hear it, so
                        ' it is reported here as zPlay's is.
                        m_stopPending = (m_playerState = enumPlayerState.STATE_PLAYING OrElse m_playerState = enumPlayerState.STATE_PAUSED)
                        m_playerWMP.Ctlcontrols.stop()
                        UpdatePlayState(enumPlayerState.STATE_STOPPED)
                End Select
            End If
        Catch

        End Try
    End Sub


    ''' <summary>
    ''' Positions are seconds from the beginning of the track, for both engines.
    ''' </summary>
    Public Shared Sub Seek(toSecond As Integer)
        Try
            ' Seek is ignored unless playback is paused or playing. A paused play stays paused at
            ' the new position.
            If m_playerState = enumPlayerState.STATE_PAUSED OrElse m_playerState = enumPlayerState.STATE_PLAYING Then
                Select Case m_playerType
                    Case enumPlayerType.PLAYER_ZPLAY
                        Dim method As New libZPlay.TSeekMethod
                        method = libZPlay.TSeekMethod.smFromBeginning
                        Dim pos As New libZPlay.TStreamTime
                        pos.sec = toSecond
                        m_playerZPlay.Seek(libZPlay.TTimeFormat.tfSecond, pos, method)
                    Case enumPlayerType.PLAYER_WMP
                        m_playerWMP.Ctlcontrols.currentPosition = toSecond
                End Select

                ' This sets the state again, but onPlayStateChanged fires only if the last
                ' reported state differs.
                If m_playerState = enumPlayerState.STATE_PLAYING Then
                    UpdatePlayState(enumPlayerState.STATE_PLAYING)
                End If
            End If
        Catch ex As Exception
            m_lastErrorCode = enumPlayerErrorCode.ERR_EXCEPTION
            m_lastErrorDesc = ex.Message
            Logger.Log.e(ex)
        End Try
    End Sub


    Private Shared Sub onMediaPlayer_PlayStateChange(sender As Object, e As _WMPOCXEvents_PlayStateChangeEvent)

        ' WMP raises its states after the calls return: once ZPlay has taken over, a change that
        ' still comes is the end of the stopped WMP play and no longer the player's state.
        If m_playerType <> enumPlayerType.PLAYER_WMP Then
            m_stopPending = False
            Return
        End If

        Try
            ' Transitioning, buffering and paused only set the state here; it is reported once, at
            ' the end of the method.
            Select Case e.newState
                Case WMPLib.WMPPlayState.wmppsTransitioning
                    m_playerState = enumPlayerState.STATE_CONNECTION
                Case WMPLib.WMPPlayState.wmppsBuffering
                    m_playerState = enumPlayerState.STATE_BUFFERING
                Case WMPLib.WMPPlayState.wmppsPlaying
                    ' Logs the URL and duration only on the first playing state of each URL.
                    If Not m_playSuccess Then
                        Dim msg As String = String.Format("Playing: {0} # {1}", m_playerWMP.URL, m_playerWMP.currentMedia.duration)
                        Logger.Log.i(msg)
                    End If
                    m_playSuccess = True
                    m_playerState = enumPlayerState.STATE_PLAYING
                    m_duration = m_playerWMP.currentMedia.duration
                Case WMPLib.WMPPlayState.wmppsPaused
                    m_playerState = enumPlayerState.STATE_PAUSED
                ' Both ready and stopped end as STOPPED, unless one of the early returns below is
                ' taken.
                Case WMPLib.WMPPlayState.wmppsStopped, WMPLib.WMPPlayState.wmppsReady
                    If e.newState = WMPLib.WMPPlayState.wmppsStopped Then
                        If m_stopPending Then
                            m_stopPending = False
                            Return
                        End If
                        ' A stop that is neither user-initiated nor after a successful start
                        ' counts as a failed attempt. For example, with three URLs where the first
                        ' fails, the index goes from 0 to 1 and urls(1) is played. The early
                        ' return means no STOPPED is reported between candidates.
                        If Not m_stoppedByUser AndAlso Not m_playSuccess Then
                            ' Playing failed --> Try next url 
                            If m_urls.Count > 1 AndAlso m_currentPlayIndex < m_urls.Count Then
                                m_currentPlayIndex += 1
                                Dim url As String = m_urls(m_currentPlayIndex)
                                ' An empty entry ends the chain and falls through to STOPPED.
                                If Not String.IsNullOrEmpty(url) Then
                                    PlayWithWMP(url)
                                    Return
                                End If
                            End If
                        End If
                    End If
                    m_playerState = enumPlayerState.STATE_STOPPED
            End Select

            ' Only the first entry of the control's error list is logged; it does not change the
            ' state.
            If m_playerWMP.Error.errorCount > 0 Then
                Logger.Log.e($"{m_playerWMP.Error.Item(0).errorCode}: {m_playerWMP.Error.Item(0).errorDescription}")
            End If
        Catch ex As Exception
            m_playerState = enumPlayerState.STATE_ERROR
            Logger.Log.e(ex)
        End Try

        ' Every path that doesn't return early, the exception path included, is reported here.
        UpdatePlayState(m_playerState)
    End Sub

    ''' <summary>
    ''' Last state passed to listeners; Play sets it to -1 to force the next report.
    ''' </summary>
    Private Shared m_last_state As enumPlayerState = enumPlayerState.STATE_NONE
    Private Shared Sub UpdatePlayState(state As enumPlayerState)
        m_playerState = state

        ' Every STOPPED, repeated or not, resets position listeners to 0 and 0.
        If m_playerState = enumPlayerState.STATE_STOPPED Then
            RaiseEvent onPlayPositionChanged(0, 0)
        End If

        If m_last_state <> state Then
            m_last_state = state
            RaiseEvent onPlayStateChanged(m_playerState, m_lastErrorCode, m_lastErrorDesc)
        End If
    End Sub

    ''' <summary>
    ''' Runs every 100 ms on a thread-pool thread and reads shared state without locking.
    ''' </summary>
    Private Shared Sub UpdatePlayPosition(sender As Object, e As ElapsedEventArgs)
        Try
            If m_playerState = enumPlayerState.STATE_BUFFERING Then
                RaiseEvent onBufferingProgressChanged(m_playerWMP.network.bufferingProgress())
            End If

            If m_playerState = enumPlayerState.STATE_PLAYING Then
                If m_playerType = enumPlayerType.PLAYER_ZPLAY Then
                    Dim status As New libZPlay.TStreamStatus
                    m_playerZPlay.GetStatus(status)
                    ' zPlay's end of track is detected by polling. Neither playing nor paused
                    ' while the state is PLAYING is reported as STOPPED within about one tick.
                    If status.fPlay = False AndAlso status.fPause = False Then
                        ' Playback ended without a stop notification
                        UpdatePlayState(enumPlayerState.STATE_STOPPED)
                        Return
                    End If
                End If

                Dim position As Integer = 0
                Select Case m_playerType
                    Case enumPlayerType.PLAYER_ZPLAY
                        Dim pos As New libZPlay.TStreamTime
                        m_playerZPlay.GetPosition(pos)
                        position = pos.sec
                    Case enumPlayerType.PLAYER_WMP
                        ' WMP's duration is read again each tick and rounded to two decimals.
                        ' Position is rounded to whole seconds with Math.Round's default to-even
                        ' rule, so 12.5 gives 12 and 13.5 gives 14.
                        m_duration = Math.Round(m_playerWMP.currentMedia.duration, 2)
                        position = Math.Round(m_playerWMP.Ctlcontrols.currentPosition)
                End Select

                ' Fire 
                RaiseEvent onPlayPositionChanged(position, m_duration)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub

End Class
