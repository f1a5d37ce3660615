''' <summary>
''' The part's log. RadioSearch and RadioStation write "Log.e" / "Log.i" unqualified: as a member of
''' this module, Log is found in the part's namespace before the imported CommUtilities.Log class.
''' </summary>
Friend Module Logger
    Private m_log As CommUtilities.Log = Nothing

    Friend ReadOnly Property Log As CommUtilities.Log
        Get
            ' Created on first read and reused; Check runs only at creation.
            If m_log Is Nothing Then
                m_log = New CommUtilities.Log(Config.LogFile, Config.Version)
                m_log.Check()
            End If
            Return m_log
        End Get
    End Property
End Module
