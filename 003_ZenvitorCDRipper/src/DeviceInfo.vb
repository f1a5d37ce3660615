''' <summary>
''' Describes an optical drive: its index, letter and description, plus internal readiness, status
''' and CDDB lookup timing state.
''' </summary>
Public Enum enumCdStatus
    Open = 0
    Closed = 1
    Ready = 2
    Busy = 3
End Enum

Public Class DeviceInfo
    ''' <summary>
    ''' 光驱序号，从0开始
    ''' </summary>
    Property Index As Integer = -1

    ''' <summary>
    ''' 光驱盘符，例：E:\
    ''' </summary>
    Property Letter As String = String.Empty

    ''' <summary>
    ''' 光驱信息
    ''' </summary>
    Property Desc As String = String.Empty
    Friend Property IsFetchingCDDBInfo As Boolean = False

    Friend Property FetchCDDBInfoTimeOut As Integer = 30
    Friend Property FetchCDDBInfoSecondsUsed As Integer = 0
    Friend Property IsReady As Boolean = False
    ''' <summary>
    ''' -1 matches no enumCdStatus member, so the status reads as unset until assigned.
    ''' </summary>
    Friend Property Status As enumCdStatus = CType(-1, enumCdStatus)

    ''' <summary>
    ''' Shows the letter, then the bracketed description, such as E:\: [Desc].
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}: [{1}]", Letter, Desc)
    End Function
End Class
