''' <summary>
''' Supplies a Windows Media Player control by creating a form that hosts it and returning the
''' form's wmpPlayer control.
''' </summary>
Friend Class WMPForm
    ''' <summary>
    ''' Use this instead constructor
    ''' </summary>
    Public Shared Function getMediaPlayer() As AxWMPLib.AxWindowsMediaPlayer
        ' Each call builds a new form, so every caller gets its own player control.
        Dim frmWMP As WMPForm = New WMPForm
        Return frmWMP.MediaPlayer
    End Function

    Public ReadOnly Property MediaPlayer() As AxWMPLib.AxWindowsMediaPlayer
        Get
            Return wmpPlayer
        End Get
    End Property
End Class
