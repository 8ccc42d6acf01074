Imports System.Text.RegularExpressions

''' <summary>
''' Helper methods for building Sql and schema names.
''' These names have strict name requirements since they will be used when
''' generating Sql.
''' </summary>
Public Module SqlNameHelper

	Public Function GetSqlFriendlyName(ByVal displayName As String) As String
		' Removes every non-word character, and Nothing gives an empty string. For example,
		' "Date Sent (UTC)" becomes "DateSentUTC". The result can be empty.
		Return Regex.Replace(If(displayName Is Nothing, String.Empty, displayName), "[\W]+", "")
	End Function

End Module
