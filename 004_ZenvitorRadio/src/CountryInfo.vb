''' <summary>
''' A country from RadioCountry.xml, as RadioSearch.GetCountryList gives it.
''' </summary>
Public Class CountryInfo
    Inherits BaseInfo
End Class
