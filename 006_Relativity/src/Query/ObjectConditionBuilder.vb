' Replaces the inherited EqualTo and In builders with Int32 versions for object fields. Each
' version passes a single id, an id array or a table-backed operand as one element. Shadows hides
' every inherited overload with the same name, so through this class only the integer forms of
' these two builders resolve. The inherited Like builders remain available.
Namespace Query
Public Class ObjectConditionBuilder
    Inherits GenericTextConditionBuilder

    Public Shared Shadows Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal id As Int32)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {id})
    End Sub
    Public Shared Shadows Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal ids() As Int32)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {ids})
    End Sub
    Public Shared Shadows Sub BuildInCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal ids() As Int32)
        condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {ids})
    End Sub
    Public Shared Shadows Sub BuildInCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As InClauseOperandSqlBacked)
        condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {secondaryOperand})
    End Sub
End Class
End Namespace
