''' <summary>
''' 表示下载质量
''' </summary>
Public Enum enumDownloadQuality
    ''' <summary>
    ''' 高音质
    ''' </summary>
    High = 0

    ''' <summary>
    ''' 标准音质
    ''' </summary>
    Standard = 1

    ''' <summary>
    ''' 低音质
    ''' </summary>
    Low = 2
End Enum
