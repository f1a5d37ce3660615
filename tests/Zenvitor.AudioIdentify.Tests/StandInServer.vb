Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the stand-in server (stubs/server/server.py) on a free port and routes this process's web
''' requests through it as their HTTP proxy; Dispose stops it.
''' </summary>
Public Class StandInServer
    Implements IDisposable

    Private ReadOnly m_process As Process
    Public ReadOnly Port As Integer = FreePort()
    ''' <summary>The folder of the server, with its yt-dlp stand-in.</summary>
    Public Shared ReadOnly Folder As String = Path.Combine(RepoRoot(), "stubs", "server")

    Public Sub New()
        Dim script = Path.Combine(Folder, "server.py")
        Dim psi As New ProcessStartInfo("python3", """" & script & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("ZENVITOR_STUB_PORT") = CStr(Port)
        m_process = Process.Start(psi)
        m_process.BeginOutputReadLine()
        m_process.BeginErrorReadLine()
        Dim until = DateTime.Now.AddSeconds(20)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Exit Do
                End Using
            Catch ex As SocketException
                If DateTime.Now > until OrElse m_process.HasExited Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
        Route()
    End Sub

    ''' <summary>Sends the http:// (and CONNECT for https://) requests of this process to the server.</summary>
    Public Sub Route()
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Port)
    End Sub

    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>The checkout: the first folder above the test assembly that holds stubs/server.</summary>
    Public Shared Function RepoRoot() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "stubs", "server"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>Fetches an address through the server (e.g. a catalogue track from the video stand-in) into file.</summary>
    Public Function Download(url As String, file As String) As String
        Using wc As New WebClient() With {.Proxy = New WebProxy("http://127.0.0.1:" & Port)}
            wc.DownloadFile(url, file)
        End Using
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            m_process.Kill()
            m_process.WaitForExit()
        Catch
        End Try
    End Sub
End Class

<CollectionDefinition("stub server")>
Public Class StandInServerCollection
    Implements ICollectionFixture(Of StandInServer)
End Class
