''' <summary>
''' A plain holder for one video's details with no behaviour of its own: each string property starts
''' empty, the extension starts as mp4, and the format array stays Nothing until assigned.
''' </summary>
Public Class VideoInfo
    ''' <summary>
    ''' Does nothing; all starting values come from the property initializers.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' 源视频顶级查询url，非具体视频的url，而是查询页面的根地址
    ''' </summary>
    Public Property VideoID() As String = String.Empty

    ''' <summary>
    ''' 实际可下载的视频地址
    ''' </summary>
    Public Property VideoUrl() As String = String.Empty

    ''' <summary>
    ''' 视频格式名称
    ''' </summary>
    Public Property FormatName() As String = String.Empty

    ''' <summary>
    ''' 文件扩展名
    ''' </summary>
    Public Property ExtensionName() As String = "mp4"

    ''' <summary>
    ''' FLV_Parse需要使用的实际源视频页面
    ''' </summary>
    Public Property WebpageUrl() As String = String.Empty
    ''' <summary>
    ''' These descriptive strings read as zero length, not Nothing, until something sets them.
    ''' </summary>
    Public Property Title() As String = String.Empty
    Public Property Duration() As String = String.Empty
    Public Property Thumbnail() As String = String.Empty
    Public Property SuggestedName() As String = String.Empty
    Public Property Description() As String = String.Empty
    Public Property UserAgent() As String = String.Empty

    ''' <summary>
    ''' youtube-dl获取的最完整的视频格式信息集合
    ''' </summary>
    Public Property Formats() As VideoFormatItem() = Nothing

End Class
