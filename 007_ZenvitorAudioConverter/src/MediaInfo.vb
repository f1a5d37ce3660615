' Reads a media file's format, duration, size and a text dump of its streams through the
' MediaInfoWrapper library. When the library gives no numeric play time, it falls back to running
' ffmpeg -i and parsing the Duration line. GetInfo is the entry point. GetDurationByFFmpeg fills
' the per-instance m_ffmpegOutput buffer through OutputDataHandler while the process runs, and
' parses it after the process exits. Fields that could not be read keep their empty or zero
' defaults.
Imports System.IO
Imports System.Text
Imports Zenvitor.CommUtilities.Utils
Imports MediaInfoWrapper

Public Class MediaInfo
    Public Property FileName As String = String.Empty
    Public Property Format As String = String.Empty
    Public Property FormatExtensions As String = String.Empty
    Public Property Duration As Integer = 0
    Public Property DurationString As String = String.Empty
    Public Property Size As Long = 0
    Public Property SizeString As String = String.Empty
    Friend Property Infomation As String = String.Empty

    ''' <summary>
    ''' Returns Nothing only for a missing path. A library failure is logged and the partly filled
    ''' object is still returned, so callers test Duration.
    ''' </summary>
    Public Shared Function GetInfo(file As String) As MediaInfo
        If Not System.IO.File.Exists(file) Then Return Nothing
        Dim inf As New MediaInfo
        Try
            inf.FileName = file
            Dim wrapper = New MediaInfoWrapper.MediaInfo(file)
            With wrapper
                inf.Format = .General(0).Format
                inf.FormatExtensions = .General(0).FormatExtensions

                Dim lTimeResult As String = .General(0).PlayTime
                If IsNumeric(lTimeResult) Then
                    ' PlayTime is treated as milliseconds; for example, 205400 gives CInt(205.4) =
                    ' 205 seconds.
                    inf.Duration = CInt(CDbl(lTimeResult) / 1000)
                    inf.DurationString = FormatTimeFromSecond2String(inf.Duration, False)
                Else
                    ' Gives 0 when ffmpeg's output holds no usable Duration, and DurationString
                    ' then stays empty.
                    inf.Duration = inf.GetDurationByFFmpeg(file)
                    If inf.Duration > 0 Then
                        inf.DurationString = FormatTimeFromSecond2String(inf.Duration, False)
                    End If
                End If
                Dim sizeStr = .General(0).FileSize
                ' Size is set only when the library reports a numeric byte count.
                If IsNumeric(sizeStr) Then
                    inf.Size = CLng(sizeStr)
                    inf.SizeString = FormatSizeFromByte(inf.Size, 2)
                End If

                ' Collects the Inform text of every general, video, audio and text stream, in that
                ' order.
                Dim sb As New StringBuilder
                For i = 0 To .GeneralCount - 1
                    sb.AppendLine(.General(i).Inform)
                Next
                If .VideoCount > 0 Then
                    For i = 0 To .VideoCount - 1
                        sb.AppendLine(.Video(i).Inform)
                    Next
                End If
                '音频
                If .AudioCount > 0 Then
                    For i = 0 To .AudioCount - 1
                        sb.AppendLine(.Audio(i).Inform)
                    Next
                End If
                '字幕
                If .TextCount > 0 Then
                    For i = 0 To .TextCount - 1
                        sb.AppendLine(.Text(i).Inform)
                    Next
                End If
                inf.Infomation = sb.ToString
            End With
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
        Return inf
    End Function

    Private m_ffmpegOutput As StringBuilder = Nothing
    Private Function GetDurationByFFmpeg(file As String) As Integer
        Try
            ' The buffer is replaced on each call. ffmpeg -i with no output file prints the stream
            ' details, including Duration, and then exits.
            m_ffmpegOutput = New StringBuilder
            Using p As New Process
                With p.StartInfo
                    .FileName = Config.ffmpegName
                    .UseShellExecute = False
                    .RedirectStandardOutput = True
                    .RedirectStandardError = True
                    .CreateNoWindow = True
                    .WorkingDirectory = System.Windows.Forms.Application.StartupPath '指定ffmpeg路径
                    .Arguments = String.Format("-i ""{0}""", file)
                End With
                AddHandler p.OutputDataReceived, AddressOf OutputDataHandler
                AddHandler p.ErrorDataReceived, AddressOf OutputDataHandler
                With p
                    .Start()
                    .BeginOutputReadLine()
                    .BeginErrorReadLine()
                    .WaitForExit()
                End With
                If (m_ffmpegOutput.Length > 0) Then
                    ' When no duration match is found, or any step throws, the result falls
                    ' through to 0.
                    With RegexGet(m_ffmpegOutput.ToString, New String() {"Duration[\s\:]+[\d\:]+", "\d+[\d\:]+\d"}, False)
                        If Not String.IsNullOrEmpty(.ToString) Then
                            Return FormatTimeFromString2Second(.ToString)
                        End If
                    End With
                End If
            End Using
        Catch
        End Try
        Return 0
    End Function
    '保存进度
    Private Sub OutputDataHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs)
        Try
            If (Not String.IsNullOrEmpty(outLine.Data)) Then
                Dim str As String = outLine.Data.ToString.Trim
                ' Lines are trimmed but keep their case, so the pattern above can find "Duration".
                m_ffmpegOutput.AppendLine(str)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try
    End Sub
End Class
