''' <summary>
''' Enumerations for player error codes, backend selection and playback states.
''' </summary>
Public Enum enumPlayerErrorCode
    ERR_NO_ERROR
    ERR_FILE_DOES_NOT_EXIST
    ERR_INVALID_FORMAT
    ERR_EXCEPTION
End Enum

Public Enum enumPlayerType
    PLAYER_ZPLAY
    PLAYER_WMP
    PLAYER_AUTO
End Enum

Public Enum enumPlayerState
    ''' <summary>
    ''' Only the states carry explicit numbers, so their Integer values stay fixed even if members
    ''' are reordered.
    ''' </summary>
    STATE_NONE = 0
    STATE_ERROR = 1
    STATE_SEARCHING = 2
    STATE_CONNECTION = 3
    STATE_BUFFERING = 4
    STATE_PLAYING = 5
    STATE_PAUSED = 6
    STATE_STOPPED = 7
End Enum
