Public Class Config
    Inherits Zenvitor.CommUtilities.Config

    ''' <summary>
    ''' Cached cover images. Each read creates the folder if it is missing, so images can be
    ''' downloaded into it straight away.
    ''' </summary>
    Public Shared ReadOnly Property SearchImageCacheDir As String
        Get
            Dim imageDir As String = System.IO.Path.Combine(UserAppDataDir, "search-image")
            If Not System.IO.Directory.Exists(imageDir) Then System.IO.Directory.CreateDirectory(imageDir)
            Return imageDir
        End Get
    End Property

    Public Shared ReadOnly Property LogFile As String
        Get
            Return System.IO.Path.Combine(UserAppLogDir, "Zenvitor.SearchMusic.log")
        End Get
    End Property

    ''' <summary>
    ''' Address of the music information service (Last.fm web API 2.0).
    ''' </summary>
    Public Shared Property LastFMApiUrl As String = "http://ws.audioscrobbler.com/2.0/"

    ''' <summary>
    ''' The key sent with every Last.fm call.
    ''' </summary>
    Public Shared Property LastFMApiKey As String = ""

End Class
