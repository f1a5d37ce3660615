' Converts an audio file into a short mono 8000 Hz WAV clip with a random name in the temp folder,
' using GetDuration to choose which part of the input to convert. Every failure is logged and
' returns an empty string instead of a path.
Imports System.IO
Imports Zenvitor.AudioConverter

''' <summary> A helper class  </summary>
Friend Class AudioHelper

    ''' <summary>
    '''  Create the wav file
    ''' </summary> 
    Public Shared Function GetWAVFile(file As String) As String
        Try
            Dim wavFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".wav")
            Dim fileExt = Path.GetExtension(file).Replace(".", "").ToLower()
            Dim duration = GetDuration(file)
            ' A duration of zero or less is not rejected here and is converted with the plain "-t
            ' 30" parameter.
            If duration > 0 AndAlso duration < 10 Then
                '10 sec is very short
                Logger.Log.w(String.Format("Input file duration '{0}' is invalid", duration))
                Return String.Empty
            End If
            Dim convertNum As Integer = 30 '30 sec
            Dim param As String = "-t " & convertNum
            ' For a 60 second input only this test holds, giving "-ss 10 -t 30"; above 90 seconds
            ' the next test replaces it with "-ss 30 -t 30".
            If duration > 30 Then
                param = "-ss 10 -t " & convertNum
            End If
            If duration > 30 * 3 Then
                param = "-ss 30 -t " & convertNum
            End If
            Dim c As New AudioConverter.Converter(file, wavFile, "wav", enumOutputQuality.Low, param)
            c.AudioChannel = 1
            c.AudioSamplingRate = 8000
            c.StartConvert(True, False)
            If System.IO.File.Exists(wavFile) Then
                Return wavFile
            Else
                Logger.Log.w("Could not create the temp wav file : " & file)
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Get the media file duration in seconds
    ''' </summary> 
    Public Shared Function GetDuration(file As String) As Integer
        Dim info = Zenvitor.AudioConverter.MediaInfo.GetInfo(file)
        Return info.Duration
    End Function

End Class
