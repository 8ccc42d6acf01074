Namespace Query
	''' <summary>
	''' This represents an In Clause that works against a local table.  An example use will be for filtering an rdo.
	''' This is not a user defined field.
	''' </summary>
	<Serializable()> _
	Public Class LocalInClauseOperand
		Inherits InClauseOperandSqlBacked

		Public Sub New()
			' Every instance starts with IsResourceTable set to False.
			Me.IsResourceTable = False
		End Sub

	End Class
End Namespace
