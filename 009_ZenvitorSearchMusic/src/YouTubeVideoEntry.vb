Imports Zenvitor.CommUtilities

''' <summary>
''' Represent a video returned by YouTube
''' </summary>
''' <remarks></remarks>
Public Class YouTubeVideoEntry

    ''' <summary>
    ''' The video ID of the media
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VideoID As String = String.Empty

    ''' <summary>
    ''' The title/caption of the media
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Title As String = String.Empty

    ''' <summary>
    ''' The URL of the media
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Url As String = String.Empty
    ''' <summary>
    ''' The duration of the media, in seconds, if available
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Duration As Integer = 0

    ''' <summary>
    ''' The duration string in format like HH:MM:SS or NA if no duration available
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property DurationString As String
        Get
            ' This is worked out from Duration on every read, so it never goes stale when
            ' Duration is set. Duration stays 0 when no length is known, so an unknown length
            ' shows whatever the shared helper returns for zero seconds.
            Return Utils.FormatTimeFromSecond2String(Duration, False)
        End Get
    End Property

    ''' <summary>
    ''' The thumbnail/preview image of the media
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Thumbnail As String = String.Empty

    ''' <summary>
    ''' The playback URL
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PlaybackUrl As String = String.Empty

    ''' <summary>
    ''' The content description of the media
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Description As String = String.Empty

    ''' <summary>
    ''' The channel title of the media
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ChannelTitle As String = String.Empty

End Class
