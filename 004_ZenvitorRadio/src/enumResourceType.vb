''' <summary>
''' Each member's name builds the resource file name and the XML node path in GetList, for example
''' Country gives RadioCountry.xml and /zenvitor/country.
''' </summary>
Public Enum enumResourceType As Integer
    Genre = 0
    Language = 1
    Country = 2
End Enum
