Imports System.Runtime.Serialization

Namespace Query
	<Serializable, DataContract()> _
	Public Class SqlMonthParameterOperand
		Inherits SqlParameterOperand

		<DataMember()> Private _isUtc As Boolean

		''' <summary>
		''' Represents a single month value encapsulated within a <see cref="SqlParameterOperand"/>
		''' Automatically assumes the type int b/c it represents a number as a month in a year.
		''' </summary>
		Public Sub New(ByVal parameterName As String, ByVal isUtc As Boolean)
			' The parameter type is always Int, holding the month number. isUtc is only recorded
			' here and does not change the type.
			MyBase.New(parameterName, SqlDbType.Int)
			_isUtc = isUtc
		End Sub

		Public ReadOnly Property IsUtc() As Boolean
			Get
				Return _isUtc
			End Get
		End Property

	End Class
End Namespace
