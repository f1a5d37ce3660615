Namespace My.Resources

    ''' <summary>
    ''' The part's resources.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        ''' <summary>
        ''' Default cover of a track without an image: a blank placeholder.
        ''' </summary>
        Friend ReadOnly Property default_radio_station As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(64, 64)
            End Get
        End Property
    End Module
End Namespace
