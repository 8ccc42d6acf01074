' Holds a named subquery as an immutable value: an alias paired with either a Condition or a
' Search, stored as Object, so readers must test which type it holds. It serializes through its
' private fields under both the binary and DataContract schemes.
Namespace Query
	<Serializable()>
	<System.Runtime.Serialization.DataContract()>
	Public Class CommonTableExpression
		<System.Runtime.Serialization.DataMember()>
		Private ReadOnly _alias As String

		<System.Runtime.Serialization.DataMember()>
		Private ReadOnly _expression As Object

		<System.Runtime.Serialization.DataMember()>
		Private ReadOnly _isRankSource As Boolean

		Public ReadOnly Property [Alias] As String
			Get
				Return _alias
			End Get
		End Property

		Public ReadOnly Property Expression As Object
			Get
				Return _expression
			End Get
		End Property

		Public ReadOnly Property IsRankSource As Boolean
			Get
				Return _isRankSource
			End Get
		End Property

		''' <summary>
		''' A Condition never marks a rank source, so _isRankSource keeps its default False.
		''' </summary>
		Public Sub New(ByVal [alias] As String, ByVal expression As Condition)
			_alias = [alias]
			_expression = expression
		End Sub

    Public Sub New(ByVal [alias] As String, ByVal expression As Search)
      _alias = [alias]
      _expression = expression
      ' The rank flag is read from the Search only once, when this object is built.
      _isRankSource = expression.IsSourceForRankColumn
    End Sub
  End Class
End Namespace
