''' <summary>
''' State of a rip, passed with CDRipper.onRipping. CDRipper keeps one instance and updates its
''' fields as the recorder reports progress.
''' </summary>
Public Class CDRipperEventArgs
    Inherits EventArgs

    Property State As enumRipState = enumRipState.None
    Property ErrorMessage As String = String.Empty
    Property OutputFolder As String = String.Empty
    ''' <summary>
    ''' CD track number (from 1) being ripped, with its percentage; TotalPercent is for the whole rip.
    ''' </summary>
    Property TrackIndex As Integer = 0
    Property TrackPercent As Integer = 0
    Property TotalPercent As Integer = 0
    Property RipType As enumRipType = enumRipType.SeparateFile
    Property Device As DeviceInfo = Nothing
    ''' <summary>
    ''' Lower-cased format name, also the extension of the output files, e.g. "mp3".
    ''' </summary>
    Property OutputFormat As String = String.Empty
End Class
