''' <summary>
''' One radio station of a search result. Culture is the language the search was made in, which
''' BuildUrl.GetStationInfo sends on to the station's address.
''' </summary>
Public Class StationInfo
    Public Sub New()
    End Sub
    Public Property ID As String = String.Empty
    Public Property Name As String = String.Empty
    Public Property From As String = String.Empty
    ''' <summary>
    ''' Address of the station's logo.
    ''' </summary>
    Public Property Image As String = String.Empty
    Public Property Culture As String = String.Empty
End Class
