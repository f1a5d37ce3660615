''' <summary>
''' Download state codes 0 to 5; an unassigned value reads as STATE_ERROR.
''' </summary>
Public Enum enumDownloadState
    STATE_ERROR = 0
    STATE_CONNECTION = 1
    STATE_PAUSED = 2
    STATE_DOWNLOADING = 3
    STATE_PROCESSING = 4
    STATE_COMPLETED = 5
End Enum
