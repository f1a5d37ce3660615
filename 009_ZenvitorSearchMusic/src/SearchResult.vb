''' <summary>
''' Represents a general search result item
''' </summary>
''' <remarks></remarks>
Public Class SearchResult

    ''' <summary>
    ''' The search keyword
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Keyword As String = String.Empty

    ''' <summary>
    ''' The total search result size
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TotalResults As Integer = 0

    ''' <summary>
    ''' The number of search result per page
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ItemsPerPage As Integer = 10

    ''' <summary>
    ''' The page index, starting with 1
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CurrentPage As Integer = 1

End Class
