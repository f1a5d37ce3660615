' Supplies the music downloader's file and folder locations on top of the shared
' CommUtilities.Config base by joining its user data and log directories with fixed file names.
Imports Zenvitor
Public Class Config
    Inherits CommUtilities.Config

    Public Const Version As String = "20160126"

    Public Shared ReadOnly Property DownloadImageCacheDir As String
        Get
            Dim imageDir As String = IO.Path.Combine(Config.UserAppDataDir, "download-image")
            ' The image cache folder is created on first read, so callers can write into the
            ' returned path without checking that it exists.
            If Not IO.Directory.Exists(imageDir) Then IO.Directory.CreateDirectory(imageDir)
            Return imageDir
        End Get
    End Property

    Public Shared ReadOnly Property LogFile As String
        Get
            Return IO.Path.Combine(Config.UserAppLogDir, "Zenvitor.MusicDownloader.log")
        End Get
    End Property
    ''' <summary>
    ''' The video helper program (yt-dlp); a bare name is looked up on the PATH.
    ''' </summary>
    Public Shared Property VideoHelperFile As String = "yt-dlp"

    Public Shared ReadOnly Property DownloadRecordsFile As String
        Get
            Return IO.Path.Combine(Config.UserAppDataDir, "cache-download.xml")
        End Get
    End Property
End Class
