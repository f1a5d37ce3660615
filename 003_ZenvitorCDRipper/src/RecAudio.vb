' Supplies one shared recorder component, taken from a hidden form created on first access.
Imports AudioSoundRecorder

Friend Class RecAudio
    Private Shared _Recorder As AudioSoundRecorder.AudioSoundRecorder = Nothing
    Friend Shared ReadOnly Property Recorder As AudioSoundRecorder.AudioSoundRecorder
        Get
            If _Recorder Is Nothing Then
                Dim frm = New PrivateWindow
                ' Show creates the form's window before hiding it again.
                frm.Show()
                frm.Hide()
                _Recorder = frm.AudioSoundRecorder1
            End If

            Return _Recorder
        End Get
    End Property
End Class
