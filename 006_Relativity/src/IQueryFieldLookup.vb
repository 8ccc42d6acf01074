' Defines a collection of ViewFieldInfo entries that can be looked up by integer id, column name,
' artifact ID, a set of ids, or FieldCategory. It also exposes an edit field and indexed fields.
Imports System.Collections.Generic

Public Interface IQueryFieldLookup
	Inherits ICollection(Of ViewFieldInfo)
	''' <summary>
	''' The two default indexers are overloaded by argument type, so lookup(5) and lookup("name")
	''' each pick their own overload.
	''' </summary>
	Default Readonly Property Item(ByVal id As Integer) As ViewFieldInfo
	Default Readonly Property Item(ByVal avfColumnName As String) As ViewFieldInfo

	Function GetFieldByArtifactID(ByVal fieldArtifactID As Integer) As ViewFieldInfo

	Function GetListOfFieldsByAvfIds(ByVal avfIds As IEnumerable(Of Integer)) As List(Of ViewFieldInfo)

	Function GetFieldsByCategory(category As FieldCategory) As List(Of ViewFieldInfo)

	ReadOnly Property EditField() As ViewFieldInfo
	ReadOnly Property IndexedFields() As ViewFieldInfo()
	Function Contains(ByVal avfColumnName As String) As Boolean
	Function Contains(ByVal avfId As Integer) As Boolean
	Function ToArray() As ViewFieldInfo()
End Interface
