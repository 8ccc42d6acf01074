''' <summary>
''' Static helpers that turn field categories from text and classify them. They decide which
''' categories count as system fields, which are reflected from another table and which are stored
''' as a column. They also convert a category array into its integer values.
''' </summary>
Public Class FieldCategoryHelper
	Public Shared Function Parse(ByVal toParse As String) As Relativity.FieldCategory
		' Enum.Parse is case-sensitive here and throws on null, empty or unknown names. Numeric
		' text such as "3" is accepted and cast even when no member has that value.
		Return CType([Enum].Parse(GetType(Relativity.FieldCategory), toParse), FieldCategory)
	End Function

	<Obsolete("This function has been turned into a property IsSystemOrRelationalField on FieldDTO")>
	Public Shared Function IsSystemField(ByVal fieldCategoryValue As Relativity.FieldCategory) As Boolean
		' Relational is counted as a system category here but not in IsSystemFieldNew; that is the
		' only difference between the two lists.
		Select Case fieldCategoryValue
			Case FieldCategory.AutoCreate, _
			 FieldCategory.FolderName, _
			 FieldCategory.Relational, _
			 FieldCategory.FileInfo, _
			 FieldCategory.ParentArtifact, _
			 FieldCategory.MarkupSetMarker
				Return True
			Case Else
				Return False
		End Select
	End Function

	<Obsolete("This function has been turned into a property IsSystemField on FieldDTO")>
	Public Shared Function IsSystemFieldNew(ByVal fieldCategoryValue As Relativity.FieldCategory) As Boolean
		Select Case fieldCategoryValue
			Case FieldCategory.AutoCreate, _
			 FieldCategory.FolderName, _
			 FieldCategory.FileInfo, _
			 FieldCategory.ParentArtifact, _
			 FieldCategory.MarkupSetMarker
				Return True
			' FileSize gets the same False as the default branch, so this case changes no result.
			Case FieldCategory.FileSize
				Return False
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' This is used to determine if the field contains data that is not in this table
	''' </summary>
	''' <param name="category"></param>
	''' <returns></returns>
	Public Shared Function IsReflected(ByVal category As Relativity.FieldCategory) As Boolean
		Select Case category
			Case FieldCategory.Reflected, FieldCategory.MultiReflected
				Return True
			Case Else
				Return False
		End Select
	End Function

	Public Shared Function GetIdArray(ByVal fieldCategories As FieldCategory()) As Integer()
		Dim ids As Integer()

		' Both null and empty input give an empty array rather than Nothing, so callers can loop
		' over the result without a check.
		If fieldCategories Is Nothing OrElse fieldCategories.Length = 0 Then
			ids = New Integer() {}
		Else
			ReDim ids(fieldCategories.Length - 1)
			For i As Integer = 0 To fieldCategories.Length - 1
				' Each category becomes its underlying integer value, keeping the input order.
				ids(i) = fieldCategories(i)
			Next
		End If

		Return ids
	End Function

	Public Shared Function IsColumnBasedCategory(category As FieldCategory) As Boolean
		' Reflected, ParentArtifact and MultiReflected are the only categories treated as not
		' column based. Every other value, including one with no named member, returns True.
		Select Case category
			Case FieldCategory.Reflected, FieldCategory.ParentArtifact, FieldCategory.MultiReflected
				Return False
			Case Else
				Return True
		End Select
	End Function
End Class
