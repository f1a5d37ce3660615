' Extends the shared configuration with this component's version string, its log file path in the
' user log folder, and the three data folders where the identification count file is kept.
Imports System.IO
Imports Zenvitor.CommUtilities

Public Class Config
    Inherits Zenvitor.CommUtilities.Config

    Public Const Version As String = "20150826"

    Public Shared ReadOnly Property LogFile As String
        Get
            Return Path.Combine(Config.UserAppLogDir, "Zenvitor.AudioIdentify.log")
        End Get
    End Property

    Friend Shared ReadOnly Property IdentifiedCountFiles As String()
        Get
            Dim filename As String = "Zenvitor.AudioIdentify.ini"
            Return New String() {Path.Combine(Config.UserAppDataPath, filename), Path.Combine(Config.UserLocalAppDataPath, filename), Path.Combine(Config.UserProgramDataPath, filename)}
        End Get
    End Property

End Class
