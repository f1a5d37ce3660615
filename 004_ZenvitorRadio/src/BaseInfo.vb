''' <summary>
''' One item of a bundled list (Radio{type}.xml); Culture is that of the list's language node.
''' </summary>
Public Class BaseInfo
    Public Sub New()
    End Sub
    Public Property ID As String = String.Empty
    Public Property Name As String = String.Empty
    Public Property Culture As String = String.Empty
End Class
