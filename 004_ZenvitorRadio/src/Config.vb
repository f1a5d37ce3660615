Public Class Config
    Inherits Zenvitor.CommUtilities.Config

    Public Const Version As String = "20170223"

    ''' <summary>
    ''' Base address of the radio directory site; BuildUrl puts the search and station addresses
    ''' under it.
    ''' </summary>
    Public Shared Property StationDirectoryUrl As String = "http://radio.vendor.example/"

    Public Shared ReadOnly Property LogFile As String
        Get
            Return System.IO.Path.Combine(Config.UserAppLogDir, "Zenvitor.Radio.log")
        End Get
    End Property

    ''' <summary>
    ''' Folder of the cached result pages; created on read.
    ''' </summary>
    Public Shared ReadOnly Property StationContentCacheDir As String
        Get
            Return System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Config.UserLocalAppDataPath, "RadioCache", "Content")).FullName
        End Get
    End Property

    ''' <summary>
    ''' Folder of the cached station logos; created on read.
    ''' </summary>
    Public Shared ReadOnly Property StationImageCacheDir As String
        Get
            Return System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Config.UserLocalAppDataPath, "RadioCache", "Image")).FullName
        End Get
    End Property

End Class
