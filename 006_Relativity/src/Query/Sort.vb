' Pairs a view field with a sort direction. The direction can be given as the enum or as text,
' which ParseSortDirection maps onto the enum.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable>
	<DataContract>
	Public Class Sort
		Public Enum SortDirectionType
			Ascending
			Descending
		End Enum

		#Region "Members"

		<DataMember>
		Private _field As ViewFieldInfo
		<DataMember>
		Private _direction As SortDirectionType

		#End Region

		#Region "Properties"

		Public ReadOnly Property Field() As ViewFieldInfo
			Get
				Return _field
			End Get
		End Property

		Public ReadOnly Property Direction() As SortDirectionType
			Get
				Return _direction
			End Get
		End Property

		#End Region

		''' <summary>
		''' Case-insensitive: "DESC" or "descending" give Descending, while Nothing, empty text,
		''' "asc" or any other text such as "down" fall back to Ascending.
		''' </summary>
		Private Shared Function ParseSortDirection(ByVal s As String) As SortDirectionType
			If String.IsNullOrEmpty(s) Then
				Return SortDirectionType.Ascending
			End If

			Select Case s.ToLower()
				Case "desc", "descending"
					Return SortDirectionType.Descending
				Case Else
					Return SortDirectionType.Ascending
			End Select
		End Function

		Public Sub New(field As ViewFieldInfo, direction As String)
			Me.New(field, ParseSortDirection(direction))
		End Sub

		Public Sub New(ByVal field As ViewFieldInfo, ByVal direction As SortDirectionType)
			_field = field
			_direction = direction
		End Sub

		''' <summary>
		''' Leaves the field as Nothing and the direction as Ascending, the enum's zero value.
		''' </summary>
		Protected Sub New()
			MyBase.New()
		End Sub
	End Class
End Namespace
