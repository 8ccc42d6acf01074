Namespace Data.RowDataGateway
	''' <summary>
	''' Names put into SQL text.
	''' </summary>
	Public Module SqlNameHelper

		''' <summary>
		''' The name as a bracketed SQL identifier, a closing bracket doubled: "a]b" gives "[a]]b]".
		''' </summary>
		Public Function GetSqlObjectName(ByVal name As String) As String
			Return "[" & name.Replace("]", "]]") & "]"
		End Function

	End Module
End Namespace
