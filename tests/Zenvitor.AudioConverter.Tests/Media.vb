''' <summary>
''' Test input files made with ffmpeg in a temp folder, and ffprobe readings.
''' </summary>
Friend Class Media
    Implements IDisposable

    ''' <summary>
    ''' A new GUID-named folder for each instance, so each instance works in its own folder.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "zenvitor-conv-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>A 440 Hz tone of the given seconds as WAV.</summary>
    Public Function Tone(name As String, seconds As Integer) As String
        Dim file = Path.Combine(Dir, name)
        ' lavfi's sine source makes the tone. -y overwrites a file of the same name, and -loglevel
        ' error keeps ffmpeg quiet.
        Run("ffmpeg", String.Format("-loglevel error -y -f lavfi -i sine=frequency=440:duration={0} ""{1}""", seconds, file))
        Return file
    End Function

    Public Shared Function Probe(file As String, entry As String) As String
        ' nw=1:nk=1 prints the bare value without section wrapper or key, so Trim leaves just the
        ' number.
        Return Run("ffprobe", String.Format("-v error -show_entries format={0} -of default=nw=1:nk=1 ""{1}""", entry, file)).Trim()
    End Function

    Private Shared Function Run(program As String, args As String) As String
        Dim psi As New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            ' Output is read to the end before waiting, so a full pipe can't stall the child
            ' process.
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class
