Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' What the CD ripper tests share: the stand-in server (CDDB, covers, the catalogue's audio), the drive
''' stand-in's folder holding two tracks of a catalogue album (The Sines, "Pure Tones": Morning Sine
''' 184 s, Quiet Carrier 207 s), and a thread with a message loop where CDRipper is used, as a form
''' would use it (its recorder raises its events on that thread).
''' </summary>
Public Class Drive
    Implements IDisposable

    Public ReadOnly Server As New StandInServer()
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "zenvitor-cd-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ServersAvailable As New ManualResetEventSlim()
    Private m_ui As Form

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Server.Download("http://video.example/media/t01.mp3", Path.Combine(Folder, "01.mp3"))
        Server.Download("http://video.example/media/t02.mp3", Path.Combine(Folder, "02.mp3"))
        Environment.SetEnvironmentVariable("ZENVITOR_CD_FOLDER", Folder)
        Zenvitor.CommUtilities.Config.AppName = "Zenvitor.CDRipper.Tests"

        Dim ready As New ManualResetEventSlim()
        Dim ui As New Thread(Sub()
                                 m_ui = New Form()
                                 m_ui.CreateControl()
                                 Dim handle = m_ui.Handle
                                 ready.Set()
                                 Application.Run()
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ready.Wait()
        AddHandler Zenvitor.CDRipper.CDRipper.onCddbServersAvailable, Sub(available) If available Then ServersAvailable.Set()
    End Sub

    ''' <summary>Runs f on the message loop's thread and returns its result.</summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return CType(m_ui.Invoke(f), T)
    End Function

    Public Sub Ui(a As Action)
        m_ui.Invoke(a)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
        m_ui.Invoke(Sub() Application.ExitThread())
        For Each appFolder In {Folder, Zenvitor.CommUtilities.Config.UserAppDataPath, Zenvitor.CommUtilities.Config.UserLocalAppDataPath}
            Try
                Directory.Delete(appFolder, True)
            Catch
            End Try
        Next
    End Sub
End Class
