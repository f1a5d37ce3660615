''' <summary>
''' Carries one download's details to event handlers: URL, state, error text, output and temporary
''' paths, elapsed time, title, thumbnail and ID3 tag values. Setting OutputFile also derives
''' TempFile, which has no setter of its own.
''' </summary>
Public Class DownloaderEventArgs

    Public Property Url As String = String.Empty
    ''' <summary>
    ''' A new instance reports paused until a state is assigned.
    ''' </summary>
    Public Property State As enumDownloadState = enumDownloadState.STATE_PAUSED

    Public Property ErrorMessage As String = String.Empty


    Private m_outputFile As String = String.Empty

    Public Property OutputFile() As String
        Get
            Return m_outputFile
        End Get
        Set(ByVal value As String)
            m_outputFile = value
            ' Empty or null paths skip the derivation, so TempFile keeps its prior value.
            If Not String.IsNullOrEmpty(m_outputFile) Then
                m_tempFile = Utils.GetDownloadTempFile(m_outputFile)
            End If
        End Set
    End Property

    Private m_tempFile As String = String.Empty
    Public ReadOnly Property TempFile() As String
        Get
            Return m_tempFile
        End Get
    End Property


    Public Property ElapsedSeconds As Long = 0

    Public Property Title As String = String.Empty
    Public Property ThumbnailUrl As String = String.Empty
    Public Property ThumbnailPath As String = String.Empty


    Public Property ID3Title As String = String.Empty
    Public Property ID3Artist As String = String.Empty
    Public Property ID3Album As String = String.Empty
    Public Property ID3CoverUrl As String = String.Empty

End Class
