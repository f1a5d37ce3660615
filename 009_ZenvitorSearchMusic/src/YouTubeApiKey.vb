Imports System.Net

''' <summary>
''' The class to manage YouTube API keys
''' </summary>
Public Class YouTubeApiKey

    ''' <summary>
    ''' The service holding the api keys
    ''' </summary>
    Const apiKeyUrl As String = "https://keys.example/base/support/client/sar/keys/youtube"

    ''' <summary>
    ''' The list of api keys
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared keys As String() = Nothing

    ''' <summary>
    ''' Get one YouTube API key
    ''' </summary>
    ''' <returns>A YouTube key, or empty string if no</returns>
    Public Shared Function GetApiKey()
        ' Keys are fetched only while the cached list is Nothing. A failed fetch leaves it
        ' Nothing, so the next call asks the service again.
        If keys Is Nothing Then
            GetAllApiKeys()
        End If

        ' got key
        If keys IsNot Nothing AndAlso keys.Length > 0 Then
            ' random one
            Dim ran As Random = New Random()
            ' The upper bound of Next is exclusive, so with 3 keys the index is 0, 1 or 2.
            Dim index As Integer = ran.Next(0, keys.Length)
            Return keys(index)
        End If

        Return ""
    End Function

    Private Shared Sub GetAllApiKeys()
        Try
            Dim request As HttpWebRequest = HttpWebRequest.Create(apiKeyUrl)
            request.Method = "Get"
            request.Timeout = 10000

            Dim content As String = CommUtilities.Utils.GetStringFromStream(request.GetResponse.GetResponseStream())
            If Not String.IsNullOrEmpty(content) Then
                ' The "apikeys" field is decrypted into one comma-separated string, and each
                ' part becomes one key.
                keys = CommUtilities.Utils.DecryptString(Newtonsoft.Json.Linq.JObject.Parse(content)("apikeys").ToString(), "<DECRYPTION_KEY>").Split(","c)
            End If

        Catch ex As Exception
            ' Any failure leaves the cached list unchanged, so GetApiKey returns an empty
            ' string.
            Logger.Log.e("Error in getting YouTube api keys: " & ex.Message)
        End Try
    End Sub
End Class
