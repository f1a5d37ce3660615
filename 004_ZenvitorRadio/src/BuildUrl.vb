''' <summary>
''' Addresses on the radio directory site, built on Config.StationDirectoryUrl.
''' </summary>
Friend Class BuildUrl

    ''' <summary>
    ''' One page of the stations matching the keyword, language and country; a blank filter is sent
    ''' empty.
    ''' </summary>
    Friend Shared Function GetSearchResults(Keyword As String, Language As String, Country As String, Page As Integer) As String
        Return String.Format("{0}search?keyword={1}&language={2}&country={3}&page={4}", Base(), Escape(Keyword), Escape(Language), Escape(Country), Page)
    End Function

    ''' <summary>
    ''' The station's stream, as the player opens it.
    ''' </summary>
    Friend Shared Function GetStationInfo(ID As String, Culture As String) As String
        Return String.Format("{0}listen?id={1}&culture={2}", Base(), Escape(ID), Escape(Culture))
    End Function

    Private Shared Function Base() As String
        Return Config.StationDirectoryUrl.TrimEnd("/"c) & "/"
    End Function

    Private Shared Function Escape(value As String) As String
        Return Uri.EscapeDataString(If(value, String.Empty))
    End Function

End Class
