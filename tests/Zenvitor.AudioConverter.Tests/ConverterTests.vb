' Drives Converter end to end on tones made by ffmpeg. Each test converts through Convert, which
' records every state and progress event into the two lists, then checks those events and reads
' the output back with MediaInfo or ffprobe. xUnit makes a new instance for each test, so each
' test gets a fresh Media folder and empty lists, and Dispose removes the folder.
Imports Zenvitor.AudioConverter

Public Class ConverterTests
    Implements IDisposable

    Private ReadOnly m_media As New Media
    Private ReadOnly m_states As New List(Of enumConvertState)
    Private ReadOnly m_progress As New List(Of Double)

    ''' <summary>
    ''' Output goes to an out subfolder as input-quality.format, e.g. tone.wav at High as "MP3"
    ''' gives out/tone-High.mp3. The format is lower-cased only for the extension and is passed to
    ''' Converter as given.
    ''' </summary>
    Private Function Convert(input As String, format As String, quality As enumOutputQuality) As String
        Dim output = Path.Combine(m_media.Dir, "out", Path.GetFileNameWithoutExtension(input) & "-" & quality.ToString() & "." & format.ToLower())
        Dim conv As New Converter(input, output, format, quality)
        AddHandler conv.onConvertStateChanged, Sub(s, e) m_states.Add(e.State)
        AddHandler conv.onConvertProgressChanged, Sub(s, e) m_progress.Add(e.Progress)
        ' The assertions read the lists right after this call, so they depend on the conversion
        ' having finished and raised its events before StartConvert(True) returns.
        conv.StartConvert(True)
        Return output
    End Function

    <Fact>
    Public Sub ConvertsWavToMp3OfTheSameLength()
        Dim mp3 = Convert(m_media.Tone("tone.wav", 5), "MP3", enumOutputQuality.Standard)

        Assert.Equal("STATE_CONVERTING STATE_COMPLETED", String.Join(" ", m_states))
        ' ffmpeg's own progress lines come before the completion's 100, never going back.
        Assert.True(m_progress.Count > 2)
        ' Comparing the list with a sorted copy checks that progress never goes down. Equal values
        ' next to each other still pass.
        Assert.Equal(m_progress.OrderBy(Function(p) p), m_progress)
        Assert.Equal(100.0, m_progress.Last())
        Dim info = MediaInfo.GetInfo(mp3)
        Assert.Equal("MPEG Audio", info.Format)
        Assert.Equal(5, info.Duration)
        Assert.Equal("00:05", info.DurationString)
        Assert.Equal(New FileInfo(mp3).Length, info.Size)
        ' ffprobe's duration is parsed with the invariant culture, so a comma-decimal culture
        ' can't misread "5.000000". Precision 1 compares both values rounded to one decimal place.
        Assert.Equal(5.0, Double.Parse(Media.Probe(mp3, "duration"), Globalization.CultureInfo.InvariantCulture), 1)
    End Sub

    <Theory>
    <InlineData("MP3", "MPEG Audio")>
    <InlineData("MP2", "MPEG Audio")>
    <InlineData("M4A", "MPEG-4")>
    <InlineData("WMA", "Windows Media")>
    <InlineData("AAC", "ADTS")>
    <InlineData("AC3", "AC-3")>
    <InlineData("FLAC", "FLAC")>
    <InlineData("WAV", "Wave")>
    Public Sub ConvertsToEveryOfferedFormat(format As String, mediaInfoFormat As String)
        ' The upper-case name must be among Converter.OutputFormats, so a format dropped from the
        ' offer fails before any conversion runs.
        Assert.Contains(format, Converter.OutputFormats)
        Dim output = Convert(m_media.Tone("tone.wav", 3), format, enumOutputQuality.High)

        Assert.Equal(enumConvertState.STATE_COMPLETED, m_states.Last())
        Dim info = MediaInfo.GetInfo(output)
        Assert.Equal(mediaInfoFormat, info.Format)
        Assert.Equal(3, info.Duration)
    End Sub

    <Theory>
    <InlineData(enumOutputQuality.High, 320000)>
    <InlineData(enumOutputQuality.Standard, 128000)>
    <InlineData(enumOutputQuality.Low, 96000)>
    Public Sub QualitySetsTheBitrate(quality As enumOutputQuality, bitrate As Integer)
        Dim mp3 = Convert(m_media.Tone("tone.wav", 2), "MP3", quality)

        Assert.Equal(enumConvertState.STATE_COMPLETED, m_states.Last())
        ' ffprobe reports bits per second. The 5000 margin means Standard passes from 123000 to
        ' 133000.
        Assert.InRange(CInt(Media.Probe(mp3, "bit_rate")), bitrate - 5000, bitrate + 5000)
    End Sub

    <Fact>
    Public Sub BadInputRaisesError()
        Dim fake = Path.Combine(m_media.Dir, "notes.wav")
        File.WriteAllText(fake, "this is text, not audio")

        Dim output = Convert(fake, "MP3", enumOutputQuality.Standard)

        ' Text under a .wav name still lets the conversion start, so STATE_CONVERTING comes before
        ' STATE_ERROR, and GetInfo gives Nothing for the output path.
        Assert.Equal("STATE_CONVERTING STATE_ERROR", String.Join(" ", m_states))
        Assert.Null(MediaInfo.GetInfo(output))
    End Sub

    <Fact>
    Public Sub MediaInfosDropMissingAndSoundlessFiles()
        Dim wav = m_media.Tone("tone.wav", 2)
        Dim text = Path.Combine(m_media.Dir, "notes.wav")
        File.WriteAllText(text, "this is text, not audio")

        ' One real tone, one text file with a .wav name and one path that was never created: only
        ' the tone should come back.
        Dim infos = Converter.GetMediaInfos({wav, text, Path.Combine(m_media.Dir, "missing.wav")})

        Assert.Equal(wav, infos.Single().FileName)
        Assert.Equal(2, infos.Single().Duration)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_media.Dispose()
    End Sub
End Class
