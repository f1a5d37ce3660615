''' <summary>
''' RipState表示抓轨状态
''' </summary>
Public Enum enumRipState
    None = 0 ' 不可用，完成，失败等状态
    Waitting = 1 '抓轨文件放入队列，等带其他文件抓轨完成
    Ripping = 2 '抓轨中
    Completed = 3 '抓轨完成
    Failed = 4 '抓失败（用户点击取消，磁盘空间不足等情况均视为失败）
End Enum

''' <summary>
''' RipType枚举用于指定抓轨方式
''' </summary>
Public Enum enumRipType
    ''' <summary>
    ''' SingleFile is 1 and SeparateFile is 0, so an unset value of this enum means SeparateFile.
    ''' </summary>
    SingleFile = 1 '所有文件存储为单个文件
    SeparateFile = 0 '每首歌各存为一个文件
End Enum

''' <summary>
''' 音频质量
''' </summary>
Public Enum enumAudioQuality
    ''' <summary>
    ''' Lower numbers mean higher quality; zero, the default, is High.
    ''' </summary>
    High = 0
    Standard = 1
    Low = 2
End Enum

''' <summary>
''' 用于表示CDDBInfoState的状态
''' </summary>
Public Enum enumCDDBInfoState
    None = 0
    Success = 1
    Failed = 2
    TimeOut = 3
End Enum
