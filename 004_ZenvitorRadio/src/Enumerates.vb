''' <summary>
''' Http Method
''' </summary>
Friend Enum enumHttpMethod
    ''' <summary>
    ''' post method
    ''' </summary>
    HTTP_POST
    ''' <summary>
    ''' get method
    ''' </summary>
    HTTP_Get
End Enum

''' <summary>
''' Order by function type
''' </summary>
Public Enum enumOrderBy
    ''' <summary>
    ''' order by station name
    ''' </summary>
    Name
    ''' <summary>
    ''' order by station rating
    ''' </summary>
    Rating
End Enum
