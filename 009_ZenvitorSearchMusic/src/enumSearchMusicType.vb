''' <summary>
''' Names the three kinds of music search: track, artist and album, each fixed to an explicit
''' integer.
''' </summary>
Public Enum enumSearchMusicType
    Track = 0
    Artist = 1
    Album = 2
End Enum
