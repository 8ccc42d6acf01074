''' <summary>
''' Wraps an enum of search provider error kinds, implicitly numbered zero through three.
''' </summary>
Public Class SearchProviderType

#Region "Enums"

    Public Enum SearchProviderError As Integer
        SearchProvider
        ViewCriteria
        MaxCharactersExceeded
        CircularSearch
    End Enum

#End Region


End Class
