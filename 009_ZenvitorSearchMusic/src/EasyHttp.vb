''' <summary>
''' One HTTP GET and the text it answered.
''' </summary>
Friend Class EasyHttp

    Public Property Html As String = String.Empty

    Public Shared Function [Get](url As String) As EasyHttp
        Using client As New CommUtilities.XWebClient
            Return New EasyHttp With {.Html = client.DownloadString(url)}
        End Using
    End Function
End Class
