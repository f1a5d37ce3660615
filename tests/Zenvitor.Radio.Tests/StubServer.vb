''' <summary>
''' Starts the stand-in server (stubs/server/server.py) on a free port for the tests of the collection
''' and sends this process's web requests through it as their proxy, as http_proxy does for the program.
''' </summary>
Public Class StubServer
    Implements IDisposable

    Public Shared ReadOnly Folder As String = FindFolder()
    Public ReadOnly Url As String
    Private ReadOnly m_process As Process

    Public Sub New()
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Url = String.Format("http://{0}:{1}/", IPAddress.Loopback, port)

        Dim psi As New ProcessStartInfo("python3", """" & Path.Combine(Folder, "server.py") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("ZENVITOR_STUB_PORT") = port.ToString()
        m_process = Process.Start(psi)
        ' The server prints its address once it listens.
        If m_process.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The stand-in server did not start")
        WebRequest.DefaultWebProxy = New WebProxy(Url)
    End Sub

    Private Shared Function FindFolder() As String
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(dir.FullName, "stubs", "server"))
            dir = dir.Parent
        Loop
        Return Path.Combine(dir.FullName, "stubs", "server")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_process.Kill()
        m_process.WaitForExit()
    End Sub
End Class

<CollectionDefinition("stub server")>
Public Class StubServerCollection
    Implements ICollectionFixture(Of StubServer)
End Class
