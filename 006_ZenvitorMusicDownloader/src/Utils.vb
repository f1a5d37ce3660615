' Maps a content type reported by a server to a bare media file extension, falling back to the
' extension in the URL's path. It also derives the temporary download path beside an output file.
' VideoFormatItem is a plain record of one downloadable format. Its lowercase property names
' follow the keys of the helper's JSON format entries, and YTHelper.GetInfo fills it from that
' JSON.
Imports System.IO
Imports Zenvitor.CommUtilities

Class Utils
    Inherits Zenvitor.CommUtilities.Utils

    ''' <summary>
    ''' Known media extensions with leading dots, compared case-insensitively by the URL fallback in
    ''' GuessExtensionName. The first match in this order decides the spelling returned.
    ''' </summary>
    Shared Property MediaExtensionNames As String() = {".mp4", ".m4b", ".m4v", ".mp4v", ".3gp", ".3g2", ".mov", ".qt", _
        ".ogm", ".ogg", ".flv", ".f4v", ".avi", ".asf", ".mp2", ".mp3", ".mp4a", ".midi", ".aiff", ".wma", ".ram", _
        ".wav", ".aac", ".m4a", ".m4p", ".mpeg", ".mpg", ".mpeg4", ".xvid", ".divx", ".h.264", ".dat", ".wmv", ".m1v", _
        ".m2v", ".asf", ".vob", ".psp", ".vcd", ".mkv", ".mks", ".mka", ".swf", ".rm", ".rmvb", ".dpg", ".ts", ".webm", _
        ".ape", ".au", ".h264", ".hlv", ".m3u8", ".f4m"}

    ''' <summary>
    ''' Returns an extension without a dot, or "" when nothing is recognised. Type must not be
    ''' Nothing, since it is lowered and trimmed before the Try block.
    ''' </summary>
    Public Shared Function GuessExtensionName(ByVal Type As String, ByVal url As String) As String
        Type = Type.ToLower.Trim
        ' This host-specific content type is mapped only for URLs containing that host name.
        ' Elsewhere it matches no branch and falls through to the URL check.
        If Type = "application/int-pl" AndAlso url.Contains("interia.pl") Then
            Return "flv"
        ElseIf Type.Contains("x-shockwave-flash") Then
            Return "swf"
        ElseIf Type.Contains("application/vnd.apple.mpegurl") Then
            Return "m3u8"
        ElseIf Type.StartsWith("video") Then
            If Type.Contains("f4m") Then
                Return "f4m"
            ElseIf Type.Contains("mp4") Then
                Return "mp4"
            ElseIf Type.Contains("3gpp2") Then
                Return "3g2"
            ElseIf Type.Contains("3gp") Then
                Return "3gp"
            ElseIf Type.Contains("h261") Then
                Return "h261"
            ElseIf Type.Contains("h263") Then
                Return "h263"
            ElseIf Type.Contains("mpeg") Then
                Return "mpeg"
            ElseIf Type.Contains("ogg") Then
                Return "ogg"
            ElseIf Type.Contains("quicktime") Then
                Return "mov"
            ElseIf Type.Contains("mov") Then
                Return "mov"
            ElseIf Type.Contains("avi") Then
                Return "avi"
            ElseIf Type.Contains("asf") Then
                Return "asf"
            ElseIf Type.Contains("wmv") Then
                Return "wmv"
            ElseIf Type.Contains("f4v") Then
                Return "f4v"
            ElseIf Type.Contains("flv") Then
                Return "flv"
            ElseIf Type.Contains("m4v") Then
                Return "m4v"
            ElseIf Type.Contains("msvideo") Then
                Return "avi"
            ElseIf Type.Contains("webm") Then
                Return "webm"
            ElseIf Type.Contains("f4f") Then
                Return "f4f"
            End If
        ElseIf Type.StartsWith("audio") Then
            If Type.Contains("midi") Then
                Return "midi"
            ElseIf Type.Contains("ogg") Then
                Return "ogg"
            ElseIf Type.Contains("m4v") Then
                Return "m4v"
            ElseIf Type.Contains("aac") Then
                Return "aac"
            ElseIf Type.Contains("aiff") Then
                Return "aiff"
            ElseIf Type.Contains("wma") Then
                Return "wma"
            ElseIf Type.Contains("realaudio") Then
                Return "ram"
            ElseIf Type.Contains("wav") Then
                Return "wav"
            ElseIf Type.Contains("mp3") Then
                Return "mp3"
            ElseIf Type.Contains("mp2") Then
                Return "mp2"
            ElseIf Type.Contains("mpeg") Then
                Return "mp3"
            ElseIf Type.Contains("mp4") Then
                Return "mp4a"
            End If
        End If
        Try
            Dim target As New Uri(url)
            Dim ext As String = Path.GetExtension(target.AbsolutePath)
            If ext <> "" Then
                For Each mExt As String In MediaExtensionNames
                    If String.Equals(mExt, ext, StringComparison.OrdinalIgnoreCase) Then
                        Return mExt.Trim(".")
                    End If
                Next
            End If
        Catch ex As Exception
            ' A malformed URL makes the Uri constructor throw, and that is reported as "", the
            ' same as no match.
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Creates a "temp" folder next to the output file if needed and returns a path inside it. For
    ''' example, "C:\out\song.mp3" gives "C:\out\temp\song.mp3.temp". The file itself is not created
    ''' here.
    ''' </summary>
    Public Shared Function GetDownloadTempFile(ByVal outputFile As String) As String
        Dim tempDir As String = Path.Combine(Path.GetDirectoryName(outputFile), "temp")
        Dim outputName As String = Path.GetFileName(outputFile)
        If Not Directory.Exists(tempDir) Then
            Directory.CreateDirectory(tempDir)
        End If
        Return Path.Combine(tempDir, outputName & ".temp")
    End Function

End Class

''' <summary>
''' Holds one entry of the helper's "formats" array. Every value stays a string, including width,
''' height, filesize and abr.
''' </summary>
Public Class VideoFormatItem

    Sub New()
    End Sub

    Property url As String = String.Empty
    Property format As String = String.Empty
    ''' <summary>
    ''' Unlike the other properties, ext defaults to "mp4" rather than empty.
    ''' </summary>
    Property ext As String = "mp4"
    Property format_note As String = String.Empty
    Property player_url As String = String.Empty
    Property format_id As String = String.Empty
    Property width As String = String.Empty
    Property height As String = String.Empty
    Property vcodec As String = String.Empty
    Property acodec As String = String.Empty
    Property abr As String = String.Empty
    Property filesize As String = String.Empty

    ''' <summary>
    ''' Produces id, note, "vcodec#acodec" and URL. For example, id 22 with note hd720 gives "22,
    ''' hd720, avc1#mp4a, " followed by the URL.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}, {1}, {2}#{3}, {4}", format_id, format_note, vcodec, acodec, url)
    End Function
End Class
