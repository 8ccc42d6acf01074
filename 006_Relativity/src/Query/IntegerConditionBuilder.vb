' Adds an In builder for Int32 fields whose values come from an InClauseOperandSqlBacked table
' reference, passed as the sole operand.
Namespace Query
Public Class IntegerConditionBuilder
    Inherits ComparableCollectionConditionBuilder(Of Int32)

#Region " Builders "
    Public Shared Sub BuildInCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As InClauseOperandSqlBacked)
        condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {secondaryOperand})
    End Sub
#End Region


End Class
End Namespace
