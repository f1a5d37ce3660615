''' <summary>
''' 历史纪录以及日志
''' </summary>
''' <remarks></remarks>
Public Class Logger

    Private Shared m_log As Zenvitor.CommUtilities.Log = Nothing
    Friend Shared ReadOnly Property Log As Zenvitor.CommUtilities.Log
        Get
            ' Created and checked on first access, then reused by every later caller.
            If m_log Is Nothing Then
                '新建
                m_log = New Zenvitor.CommUtilities.Log(Config.LogFile, "20170223")
                m_log.Check()
            End If
            Return m_log
        End Get
    End Property
End Class
