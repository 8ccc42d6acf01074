' Fills a condition with the field, EqualTo and the boolean as its terms, clearing any terms it
' held before.
Namespace Query
Public Class BooleanConditionBuilder
    Inherits ConditionBuilderBase

    Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As Boolean)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
    End Sub

End Class
End Namespace
