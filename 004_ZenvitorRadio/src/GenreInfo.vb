''' <summary>
''' A genre from RadioGenre.xml, as RadioSearch.GetGenreList gives it.
''' </summary>
Public Class GenreInfo
    Inherits BaseInfo
End Class
