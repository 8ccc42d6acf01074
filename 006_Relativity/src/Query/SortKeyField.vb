' Sort on a caller-supplied field; each constructor passes the field and the direction, as text or
' SortDirectionType, straight to Sort.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable(), DataContract()> _
	Public Class SortKeyField
        Inherits Sort

        Public Sub New(ByVal field As ViewFieldInfo, ByVal direction As String)
            MyBase.New(field, direction)
        End Sub

		Public Sub New(ByVal field As ViewFieldInfo, ByVal direction As SortDirectionType)
			MyBase.New(field, direction)
		End Sub

		Protected Sub New()
			MyBase.New()
		End Sub
	End Class
End Namespace
