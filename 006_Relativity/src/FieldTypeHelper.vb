''' <summary>
''' Maps field types between enum values, integer IDs and text names, and classifies type names.
''' Parse and GetFieldTypeID go from text to a type. GetText goes back from an integer, and
''' GetAllValues supplies a name list with a leading blank.
''' </summary>
Public Class FieldTypeHelper
	Public Enum FieldType
		Empty = -1
		Varchar = 0
		[Integer] = 1
		[Date] = 2
		[Boolean] = 3
		Text = 4
		[Code] = 5
		[Decimal] = 6
		[Currency] = 7
		MultiCode = 8
		[File] = 9
		[Object] = 10
		User = 11
		LayoutText = 12
		Objects = 13
		OffTableText = 14
	End Enum

	Public Shared Function GetFieldTypeID(ByVal type As String) As Int32
		' Null or empty text returns -1, the value of Empty, instead of throwing.
		If String.IsNullOrEmpty(type) Then Return -1
		Return Parse(type)
	End Function

	Public Shared Function Parse(ByVal type As String) As Relativity.FieldTypeHelper.FieldType
		' Only spaces are stripped, so "Layout Text" becomes LayoutText (12). Matching is
		' case-sensitive, and unknown names throw.
		Return CType([Enum].Parse(GetType(Relativity.FieldTypeHelper.FieldType), type.Replace(" ", "")), FieldType)
	End Function

	Public Shared Function GetIdArray(ByVal fieldTypes As FieldType()) As Integer()
		' A null array throws here. An empty array gives ids(-1), which is an empty array.
		Dim ids(fieldTypes.Length - 1) As Integer
		For i As Integer = 0 To fieldTypes.Length - 1
			ids(i) = fieldTypes(i)
		Next
		Return ids
	End Function

	Public Shared Function GetAllValues() As String()
		' This order differs from the enum values, and OffTableText is absent, so a list index is
		' not a type ID.
		Return {String.Empty, "Varchar", "Text", "Date", "Integer", "Decimal", "Currency", "Boolean", "Code", "MultiCode", "User", "File", "LayoutText", "Object", "Objects"}
	End Function

	Public Shared Function GetText(ByVal value As Int32) As String
		' Values outside 0 to 14, including -1 for Empty, give an empty string.
		If value < 0 OrElse value > 14 Then Return String.Empty

		Return CType(value, Relativity.FieldTypeHelper.FieldType).ToString
	End Function

	Public Shared Function IsColumnBasedFieldType(type As FieldType) As Boolean
		Select Case type
			Case FieldType.Code, FieldType.LayoutText, FieldType.MultiCode, FieldType.Objects
				Return False
			Case Else
				Return True
		End Select
	End Function

	''' <summary>
	''' This is intended for validating a value when a user enters it - which does not include objects or objectsets
	''' </summary>
	''' <param name="type"></param>
	''' <returns></returns>
	Public Shared Function IsObjectFieldType(ByVal type As String) As Boolean
		' Listed names return False and anything else returns True. That includes "object", and
		' also unlisted or misspelled text such as "offtabletext". A null string throws at
		' ToLower.
		Select Case type.ToLower()
			Case "varchar", "integer", "date", "boolean", "text", "code", "decimal", "currency", "multicode", "file", "user", "layouttext", "objects"
				Return Not True
			Case Else
				Return Not False
		End Select
	End Function

	Public Shared Function IsObjectsFieldType(ByVal type As String) As Boolean
		Select Case type.ToLower()
			' Mirrors IsObjectFieldType, except that "object" is listed, so "objects" and any
			' unlisted text return True.
			Case "varchar", "integer", "date", "boolean", "text", "code", "decimal", "currency", "multicode", "file", "user", "layouttext", "object"
				Return Not True
			Case Else
				Return Not False
		End Select
	End Function

End Class
