' Describes an IN-clause operand supplied as a SqlDbType.Structured parameter. Besides the
' inherited name and type, it keeps an IdColumnName that can also be set after construction.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable, DataContract()> _
	Public Class InClauseOperandTableValuedParameterBacked
		Inherits SqlParameterOperand

		Private _IdColumnName As String
		<DataMember()>
		Public Property IdColumnName() As String
			Get
				Return _IdColumnName
			End Get
			Set(ByVal value As String)
				_IdColumnName = value
			End Set
		End Property

		Public Sub New(ByVal parameterName As String, ByVal idColumnName As String)
			MyBase.New(parameterName, SqlDbType.Structured)
			Me.IdColumnName = idColumnName
		End Sub
	End Class
End Namespace
