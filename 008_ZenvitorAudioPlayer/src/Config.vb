''' <summary>
''' Holds the version constant and builds the log file path inside the inherited user log directory.
''' </summary>
Public Class Config
    Inherits Zenvitor.CommUtilities.Config


    Public Const Version = "20170223"

    Public Shared ReadOnly Property LogFile As String
        Get
            Return System.IO.Path.Combine(UserAppLogDir, "Zenvitor.AudioPlayer.log")
        End Get
    End Property

End Class
