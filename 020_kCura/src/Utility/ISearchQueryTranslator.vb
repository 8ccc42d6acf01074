Namespace Utility
''' <summary>
''' Defines the basic functions used for performing search translations.
''' </summary>
Public Interface ISearchQueryTranslator
	''' <summary>
	''' The output is SQL text; embed it only where a SQL fragment is expected.
	''' </summary>
	Function SearchStringToSqlString(ByVal searchString As String) As String
End Interface
End Namespace
