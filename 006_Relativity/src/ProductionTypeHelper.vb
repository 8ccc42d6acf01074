' Supplies production type choices: it parses names into ProductionType, builds a DataTable for
' dropdown binding, and gives a display label for each type.
Imports System.Data

Public Class ProductionTypeHelper
	Public Shared Function Parse(ByVal s As String) As ProductionType
		Return [Enum].Parse(GetType(ProductionType), s)
	End Function
	Public Shared Function GetAllTypes(Optional ByVal includeNullable As Boolean = True) As DataTable
		Dim table = New DataTable()
		table.Columns.Add("DisplayName")
		table.Columns.Add("ArtifactID")
		' With the default of True, a blank row with an empty DisplayName and ArtifactID goes
		' first, so the list can start with no selection.
		If includeNullable = True Then
			table.Rows.Add(New String() {"", ""})
		End If
		table.Rows.Add(New String() {"Images and Natives", "0"})
		table.Rows.Add(New String() {"Images Only", "1"})
		table.Rows.Add(New String() {"Natives Only", "2"})
		Return table
	End Function

	''' <summary>
	''' These labels differ from the GetAllTypes text, for example "Native Only" versus "Natives
	''' Only". NotInProduction yields an empty string, and any value not matched returns Nothing.
	''' </summary>
	Public Shared Function GetCodeNameString(ByVal type As ProductionType) As String
		Dim codeString As String = Nothing
		Select Case type
			Case Relativity.ProductionType.ImagesAndNativesBoth
				codeString = "Images and Native"
			Case Relativity.ProductionType.ImagesOnly
				codeString = "Images Only"
			Case Relativity.ProductionType.NativesOnly
				codeString = "Native Only"
			Case Relativity.ProductionType.NotInProduction
				codeString = String.Empty
		End Select

		Return codeString
	End Function
End Class
