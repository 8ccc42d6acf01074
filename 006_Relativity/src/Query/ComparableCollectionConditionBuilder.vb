' Builds In conditions: the whole T array is passed as one operand, wrapped in a one-element
' Object array.
Namespace Query
  Public Class ComparableCollectionConditionBuilder(Of T As IComparable(Of T))
    Inherits ComparableConditionBuilder(Of T)

    Public Shared Sub BuildInCondition(condition As Condition, primaryOperand As ViewFieldInfo, secondaryOperand As T())
      condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {secondaryOperand})
    End Sub
  End Class
End Namespace
