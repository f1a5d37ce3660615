' Lazily builds one shared log on first access, using the configured log file and version.
Imports Zenvitor.CommUtilities

Public Class Logger
    Private Shared m_log As Zenvitor.CommUtilities.Log = Nothing
    Friend Shared ReadOnly Property Log As Zenvitor.CommUtilities.Log
        Get
            If m_log Is Nothing Then
                m_log = New Zenvitor.CommUtilities.Log(Config.LogFile, Config.Version)
                ' Runs only on first creation.
                m_log.Check()
            End If

            Return m_log
        End Get
    End Property
End Class
