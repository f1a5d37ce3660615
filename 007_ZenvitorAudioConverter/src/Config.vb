''' <summary>
''' 配置：日志文件、ffmpeg 程序名、打开文件的过滤器
''' </summary>
Public Class Config
    Inherits Zenvitor.CommUtilities.Config

    Public Const Version As String = "20170223"

    Public Shared ReadOnly Property LogFile As String
        Get
            Return IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppLogDir, "Zenvitor.AudioConverter.log")
        End Get
    End Property

    ''' <summary>
    ''' ffmpeg program name, without folder or extension: Windows finds ffmpeg.exe beside the
    ''' program (the working directory), Mono finds ffmpeg on the PATH.
    ''' </summary>
    Public Shared ReadOnly Property ffmpegName As String
        Get
            Return "ffmpeg"
        End Get
    End Property

    ''' <summary>
    ''' OpenFileDialog filter of every audio and video file ffmpeg reads.
    ''' </summary>
    Public Shared ReadOnly Property AllMediaFilter As String
        Get
            Return "All Media Files|*.mp3;*.mp2;*.m4a;*.wma;*.aac;*.ac3;*.flac;*.wav;*.ogg;*.oga;*.weba;*.mp4;*.m4v;*.flv;*.avi;*.wmv;*.mkv;*.mov;*.webm;*.3gp|All Files|*.*"
        End Get
    End Property
End Class
