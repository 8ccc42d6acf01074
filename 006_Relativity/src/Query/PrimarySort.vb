' A Sort with no members of its own; both constructors pass the field and direction straight to
' the matching Sort constructor.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable>
	<DataContract>
	Public Class PrimarySort
		Inherits Sort

		Public Sub New(ByVal field As ViewFieldInfo, ByVal direction As String)
			MyBase.New(field, direction)
		End Sub

		Public Sub New(ByVal field As ViewFieldInfo, ByVal direction As SortDirectionType)
			MyBase.New(field, direction)
		End Sub

	End Class
End Namespace
