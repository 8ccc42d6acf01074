' Sets a condition to test a field for equality with an integer or a byte array, replacing its
' earlier terms.
Namespace Query.ConditionBuilder.Specialized
	Public Class RelationalConditionBuilder

		Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As Integer)
			condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
		End Sub

		''' <summary>
		''' The byte array is stored as one operand term, not spread out one term per byte.
		''' </summary>
		Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand() As Byte)
			condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
		End Sub
	End Class
End Namespace
