' Builds the part's log on first read, labelled with this assembly's version, and checks it once
' before every later read shares it.
Imports Zenvitor.CommUtilities

Public Class Logger
    Private Shared m_log As Log = Nothing

    Friend Shared ReadOnly Property Log As Log
        Get
            If m_log Is Nothing Then
                m_log = New Log(Config.LogFile, GetType(Logger).Assembly.GetName().Version.ToString())
                m_log.Check()
            End If
            Return m_log
        End Get
    End Property
End Class
