''' <summary>
''' Represents a single track data object
''' </summary>
''' <remarks></remarks>
Public Class TrackItem

    ''' <summary>
    ''' The GUID of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property GUID As String = String.Empty

#Region "Track item"
    ''' <summary>
    ''' The track ID of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TrackID As String = String.Empty

    ''' <summary>
    ''' The track name of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TrackName As String = String.Empty

    ''' <summary>
    ''' The URL of the track
    ''' </summary>
    ''' <remarks></remarks>
    Public Property URL As String = String.Empty

    ''' <summary>
    ''' The image URL of the track
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ImageUrl As String = String.Empty

    ''' <summary>
    ''' The listeners of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Listeners As Integer = 0

    ''' <summary>
    ''' The play count of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PlayCount As Integer = 0

#End Region

#Region "Artist item"
    ''' <summary>
    ''' The artist ID of the associated artist of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ArtistID As String = String.Empty

    ''' <summary>
    ''' The artist name of the associated artist of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ArtistName As String = String.Empty

    ''' <summary>
    ''' The URL of the artist of the track object
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ArtistUrl As String = String.Empty

#End Region

#Region "Album item"
    ''' <summary>
    ''' The album ID
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AlbumID As String = String.Empty

    ''' <summary>
    ''' The album name
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AlbumName As String = String.Empty

    ''' <summary>
    ''' The URL of the album
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AlbumUrl As String = String.Empty

    ''' <summary>
    ''' The album image URL
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AlbumImageUrl As String = String.Empty

    ''' <summary>
    ''' The duration of the track, in seconds. Non-zero if available
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Duration As Integer = 0

#End Region

    ''' <summary>
    ''' The YouTube entries
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property YouTubeEntries As YouTubeMusicEntry() = Nothing

    ''' <summary>
    ''' The YouTube page URL
    ''' </summary>
    ''' <remarks></remarks>
    Public Property YouTubePageUrl As String = String.Empty
End Class
