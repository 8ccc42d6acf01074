' Passes a Query to InitializeCondition, either alone or together with a field. No operator is
' chosen here.
Namespace Query
Public Class SubqueryConditionBuilder
    Public Shared Sub BuildCondition(ByVal condition As Condition, ByVal subQuery As Query)
        condition.InitializeCondition(subQuery)
    End Sub
    Public Shared Sub BuildCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal subQuery As Query)
        condition.InitializeCondition(primaryOperand, subQuery)
    End Sub
End Class
End Namespace
