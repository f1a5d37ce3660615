''' <summary>
''' A language from RadioLanguage.xml, as RadioSearch.GetLangList gives it.
''' </summary>
Public Class LangInfo
    Inherits BaseInfo
End Class
