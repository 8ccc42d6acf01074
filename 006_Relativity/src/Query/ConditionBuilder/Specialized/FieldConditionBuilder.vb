' Builds a field-to-field equality: the second field becomes the only operand after EqualTo,
' replacing the condition's earlier terms.
Namespace Query.ConditionBuilder.Specialized
Public Class FieldConditionBuilder

    Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As ViewFieldInfo)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
    End Sub

End Class
End Namespace
