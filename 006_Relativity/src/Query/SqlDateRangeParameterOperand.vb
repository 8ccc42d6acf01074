' Represents a date range as two DateTime SQL parameters. The inherited name and type form the
' lower bound, and UpperBound holds a separate operand for the upper bound. UpperBoundInclusive
' records whether the upper end is included; the lower bound carries no such flag.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable, DataContract()> _
	Public Class SqlDateRangeParameterOperand
		Inherits SqlParameterOperand

		<DataMember()> Private _upperBound As SqlParameterOperand
		<DataMember()> Private _upperBoundInclusive As Boolean

		Public ReadOnly Property UpperBoundInclusive() As Boolean
			Get
				Return _upperBoundInclusive
			End Get
		End Property

		Public ReadOnly Property UpperBound() As SqlParameterOperand
			Get
				Return _upperBound
			End Get
		End Property

		''' <summary>
		''' Defaults the type of the operand to <see cref="SqlDbType"/>.DateTime
		''' </summary>
		Public Sub New(ByVal lowerBoundParameterName As String, ByVal upperBoundParameterName As String, ByVal upperBoundInclusive As Boolean)
			MyBase.New(lowerBoundParameterName, SqlDbType.DateTime)
			Me._upperBound = New SqlParameterOperand(upperBoundParameterName, SqlDbType.DateTime)
			Me._upperBoundInclusive = upperBoundInclusive
		End Sub
	End Class
End Namespace
