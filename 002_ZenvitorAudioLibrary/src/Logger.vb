''' <summary>
''' Creates one shared log on first access, bound to the library's log file and version, and calls
''' Check only then.
''' </summary>
Public Class Logger
    Private Shared m_log As CommUtilities.Log = Nothing

    Friend Shared ReadOnly Property Log() As CommUtilities.Log
        Get
            If m_log Is Nothing Then
                m_log = New CommUtilities.Log(Config.LogFile, Config.Version)
                m_log.Check()
            End If

            Return m_log
        End Get
    End Property
End Class
