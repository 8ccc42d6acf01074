' Shared helpers turn a field, one comparable value and a comparison operator into a Condition by
' calling its InitializeCondition. The methods differ only in the Operator they pass. The value is
' boxed into a one-element Object array, so Condition receives operands in the same shape as the
' In builder, which passes its whole array as that single element.
Namespace Query
	Public Class ComparableConditionBuilder(Of T As IComparable(Of T))
		Inherits ConditionBuilderBase

		''' <summary>
		''' The IComparable constraint limits T to orderable types, but no comparison happens here.
		''' </summary>
		Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As T)
			condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
		End Sub

		Public Shared Sub BuildGreaterThanCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As T)
			condition.InitializeCondition(primaryOperand, [Operator].GreaterThan, New Object() {secondaryOperand})
		End Sub

		Public Shared Sub BuildGreaterThanEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As T)
			condition.InitializeCondition(primaryOperand, [Operator].GreaterThanEqualTo, New Object() {secondaryOperand})
		End Sub

		Public Shared Sub BuildLessThanCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As T)
			condition.InitializeCondition(primaryOperand, [Operator].LessThan, New Object() {secondaryOperand})
		End Sub

		Public Shared Sub BuildLessThanEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As T)
			condition.InitializeCondition(primaryOperand, [Operator].LessThanEqualTo, New Object() {secondaryOperand})
		End Sub
	End Class
End Namespace
