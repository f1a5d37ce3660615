Namespace My.Resources

    ''' <summary>
    ''' The part's images. The default station logo is a blank placeholder drawn in code, so the part
    ''' carries no image file; each read gives a new image the caller may dispose.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Friend ReadOnly Property default_radio_station As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(100, 100)
            End Get
        End Property
    End Module
End Namespace
