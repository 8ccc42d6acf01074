' Shared base of the condition builders; its IsSet builder stores only field and operator, with no
' operands.
Namespace Query
Public MustInherit Class ConditionBuilderBase

    Public Shared Sub BuildIsSetCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo)
        condition.InitializeCondition(field, [Operator].IsSet)
    End Sub

    Protected Sub New()
    End Sub
End Class
End Namespace
