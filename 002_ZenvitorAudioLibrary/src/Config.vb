''' <summary>
''' Extends the shared CommUtilities configuration with this library's version constant, the
''' reserved name of the recorded playlist, and paths to that playlist's XML file and the log file.
''' </summary>
Public Class Config
    Inherits CommUtilities.Config

    Public Const Version As String = "20151211"
    Public Const RecordedPlaylistName As String = "{RecordedPlaylist}"

    Public Shared ReadOnly Property RecordedPlaylistFile As String
        Get
            Return IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppDataDir, "rec_records.xml")
        End Get
    End Property

    Public Shared ReadOnly Property LogFile As String
        Get
            Return IO.Path.Combine(Zenvitor.CommUtilities.Config.UserAppLogDir, "Zenvitor.AudioLibrary.log")
        End Get
    End Property
End Class
