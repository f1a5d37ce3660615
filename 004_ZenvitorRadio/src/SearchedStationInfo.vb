''' <summary>
''' Holds a station search's key, paging state (20 per page, starting at page 1) and its result
''' stations, which stay Nothing until set.
''' </summary>
Public Class SearchedStationInfo
    Public Sub New()
    End Sub
    Public Property Key As String = String.Empty
    Public Property TotalCount As Integer = 0
    Public Property CountPerPage As Integer = 20
    Public Property CurrentPage As Integer = 1
    Public Property Stations As StationInfo() = Nothing
End Class
