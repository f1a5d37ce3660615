Partial Public Class CDRipper
    ''' <summary>
    ''' The recorder control shared by the whole part, created on first use (see RecAudio).
    ''' </summary>
    Private Shared ReadOnly Property Recorder As AudioSoundRecorder.AudioSoundRecorder
        Get
            Return RecAudio.Recorder
        End Get
    End Property
End Class
