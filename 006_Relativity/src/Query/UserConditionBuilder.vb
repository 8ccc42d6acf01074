' Builders for user fields. EqualTo targets either the current user, through a LoggedInUser
' operand, or a specific id. In takes an id list or a table-backed operand. Like is delegated to
' GenericTextConditionBuilder. This class inherits ConditionBuilderBase rather than the text
' builders, which is why Like has to be forwarded explicitly.
Namespace Query
Public Class UserConditionBuilder
    Inherits ConditionBuilderBase

    Public Shared Sub BuildEqualToLoggedInUserCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo)
        ' A new LoggedInUser carries no data, so only its type marks the operand as the current
        ' user.
        condition.InitializeCondition(field, [Operator].EqualTo, New Object() {New LoggedInUser()})
    End Sub

    Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal userID As Int32)
        condition.InitializeCondition(field, [Operator].EqualTo, New Object() {userID})
    End Sub


    Public Shared Sub BuildInCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal ids() As Int32)
        condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {ids})
    End Sub
    Public Shared Sub BuildInCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As InClauseOperandSqlBacked)
        condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {secondaryOperand})
    End Sub

    Public Shared Sub BuildLikeCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal compareTo As String, ByVal conditionType As LikeOperatorType)
        ' Forwards to the typed Like overload, so the value is wrapped in a TextLikeOperand with
        ' the given match type.
        GenericTextConditionBuilder.BuildLikeCondition(condition, field, compareTo, conditionType)
    End Sub
End Class
End Namespace
