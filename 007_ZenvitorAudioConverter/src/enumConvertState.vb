''' <summary>
''' Names six conversion states, each pinned to a fixed integer from 0 to 5.
''' </summary>
Public Enum enumConvertState
    STATE_WAITTING = 0
    STATE_ERROR = 1
    STATE_CONVERTING = 2
    STATE_MERGEING = 3
    STATE_COMPLETED = 4
    STATE_STOPPED = 5
End Enum
