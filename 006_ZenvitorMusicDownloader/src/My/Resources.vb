Namespace My.Resources

    ''' <summary>
    ''' The part's resources, embedded by the project file under their own names.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        ''' <summary>
        ''' A short beep (WAV) played when a download is completed.
        ''' </summary>
        Friend ReadOnly Property download_complete As IO.Stream
            Get
                Return GetType(Resources).Assembly.GetManifestResourceStream("download_complete.wav")
            End Get
        End Property
    End Module
End Namespace
