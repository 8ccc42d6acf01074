Imports System.Runtime.Serialization

Namespace Query
	<Serializable(), DataContract()> _
	Public Class SqlTextSearchParameterOperand
		Inherits SqlParameterOperand

		<DataMember()> Private _fields() As ViewFieldInfo
		Public ReadOnly Property Fields() As ViewFieldInfo ()
			Get
				Return _fields
			End Get
		End Property

		''' <summary>
		''' Defaults the type to a SqlDbType.NVarChar which represents a search term.
		''' </summary>
		Public Sub New(ByVal parameterName As String, ByVal fields() As ViewFieldInfo)
			' The array is held by reference, so later changes the caller makes to it also show
			' through Fields.
			MyBase.New(parameterName, SqlDbType.NVarChar)
			_fields = fields
		End Sub

	End Class
End Namespace
