' Holds one audio file's path, byte size, duration, their display strings, its ID3 tag and
' creation time, as filled by Library.GetFilesInfo.
Imports Zenvitor.Utils.ID3
Public Class AudioInfo
    Public Property FileName As String = String.Empty
    Public Property Size As Long = 0
    Public Property FormatedSize As String = String.Empty
    Public Property Duration As Long = 0
    Public Property FormatedDuration As String = String.Empty
    Public Property Tag As ID3Tag = Nothing
    Public Property CreatTime As String = ""

    Public Overrides Function ToString() As String
        ' Argument 0 is the line break, so file name, formatted size, formatted duration and
        ' creation time each print on their own line.
        Return String.Format("{1}{0}{2}{0}{3}{0}{4}", vbCrLf, FileName, FormatedSize, FormatedDuration, CreatTime)
    End Function
End Class
