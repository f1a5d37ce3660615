''' <summary>
''' Hidden form that hosts the recorder control, so that the control has a window and its events
''' arrive on the thread that created it. RecAudio creates it once.
''' </summary>
Friend Class PrivateWindow

End Class
