''' <summary>
''' Represent a music video object returned by YouTube API
''' </summary>
''' <remarks></remarks>
Public Class YouTubeMusicEntry
    Inherits YouTubeVideoEntry

    ''' <summary>
    ''' The similarity of the video title against the track name
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property TitleSimilarity As Double

    ''' <summary>
    ''' The difference of the video duration against the track duration
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property DurationDifference As Integer

    ''' <summary>
    ''' Indicates if the video name has trusted words like official, complete, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property HasTrustedWords As Boolean

    ''' <summary>
    ''' The index in the search result
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property SearchResultIndex As Integer

    ''' <summary>
    ''' The matching score
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property Score As Double = 0

    ''' <summary>
    ''' Writes the matching fields as one "Name:value" pair per line, joined by CRLF. Numbers
    ''' are converted with the current culture's default format, so a Score of 0.5 can appear as
    ''' "0,5" where the comma is the decimal separator.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Score:" & Score & vbCrLf &
            "HasTrustedWords:" & HasTrustedWords & vbCrLf &
            "TitleSimilarity:" & TitleSimilarity & vbCrLf &
            "DurationDifference:" & DurationDifference & vbCrLf &
            "Title: " & Title & vbCrLf &
            "URL:" & Url & vbCrLf &
            "Duration:" & Duration & vbCrLf &
            "DurationString:" & DurationString & vbCrLf &
            "PlaybackURL:" & PlaybackUrl
    End Function
End Class
