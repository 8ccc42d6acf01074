' Fills a condition with a field, a caller-chosen operator and SQL parameter operands, clearing
' its earlier terms.
Namespace Query.ConditionBuilder.Specialized
	Public Class ParameterizedConditionBuilder

		Public Shared Sub BuildCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal op As [Operator], ByVal parameter As SqlParameterOperand)
			condition.InitializeCondition(primaryOperand, op, New Object() {parameter})
		End Sub

		''' <summary>
		''' The array is wrapped as a single term, so the condition ends with three terms, not one
		''' term per parameter.
		''' </summary>
		Public Shared Sub BuildCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal op As [Operator], ByVal parameters() As SqlParameterOperand)
			condition.InitializeCondition(primaryOperand, op, New Object() {parameters})
		End Sub

	End Class
End Namespace
