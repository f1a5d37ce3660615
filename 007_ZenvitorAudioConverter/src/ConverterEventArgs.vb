''' <summary>
''' 转换状态与进度
''' </summary>
Public Class ConverterEventArgs
    Public Property State As enumConvertState = enumConvertState.STATE_WAITTING
    Public Property FileName As String = String.Empty
    Public Property OutputFile As String = String.Empty
    Public Property OutputDir As String = String.Empty
    Public Property OutputFormat As String = String.Empty
    ''' <summary>
    ''' Format of the intermediate files of a merge; the single-file constructor leaves it "".
    ''' </summary>
    Public Property OutputTempFormat As String = String.Empty
    Public Property Quality As enumOutputQuality = enumOutputQuality.Standard
    Public Property MergeFiles As Boolean = False
    Public Property IsMerging As Boolean = False
    Public Property CopyID3Tags As Boolean = False
    Public Property AdditionalArgs As String = String.Empty
    Public Property CurrentSeconds As Integer = 0
    Public Property TotalSeconds As Integer = 0
    ''' <summary>
    ''' 0 to 100
    ''' </summary>
    Public Property Progress As Double = 0
End Class
