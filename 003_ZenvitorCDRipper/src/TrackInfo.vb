''' <summary>
''' Holds one track's index, duration with its display text, title and path.
''' </summary>
Public Class TrackInfo
    Property Index As Integer = 0
    Property Duration As Integer = 0
    Property DurationString As String = String.Empty
    Property Title As String = String.Empty
    Property Path As String = String.Empty
End Class
