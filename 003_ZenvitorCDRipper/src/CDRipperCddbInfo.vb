''' <summary>
''' Album information of a CD from CDDB, passed with CDRipper.onCddbInfoAvailable. Only State is
''' set when the request failed or timed out.
''' </summary>
Public Class CDRipperCddbInfo
    Property State As enumCDDBInfoState = enumCDDBInfoState.None
    Property AlbumTitle As String = String.Empty
    Property AlbumArtist As String = String.Empty
    Property AlbumGenre As String = String.Empty
    Property AlbumYear As String = String.Empty

    ''' <summary>
    ''' One "Name: value" line for each field, joined by vbCrLf.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Join(vbCrLf, New String() {"Title: " & AlbumTitle, "Artist: " & AlbumArtist, "Genre: " & AlbumGenre, "Year: " & AlbumYear})
    End Function
End Class
