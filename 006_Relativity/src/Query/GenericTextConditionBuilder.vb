' Shared helpers that set up a Condition on a string field with EqualTo, In or Like. Each helper
' passes its operand as the only element of an Object array, so an array argument stays a single
' operand instead of being spread. The Like overloads wrap plain strings in TextLikeOperand and
' default to Contains when no match type is given.
Namespace Query
Public Class GenericTextConditionBuilder
    Inherits ComparableConditionBuilder(Of String)

    Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand() As String)
        ' The whole string array is one operand, not one operand per value.
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
    End Sub
    Public Shared Sub BuildInCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand() As String)
        condition.InitializeCondition(primaryOperand, [Operator].In, New Object() {secondaryOperand})
    End Sub
    Public Shared Sub BuildLikeCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand() As TextLikeOperand)
        condition.InitializeCondition(primaryOperand, [Operator].Like, New Object() {secondaryOperand})
    End Sub
    Public Shared Sub BuildLikeCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As String, ByVal conditionType As LikeOperatorType)
        ' Wraps the single string so that the match type travels with the value.
        condition.InitializeCondition(primaryOperand, [Operator].Like, New Object() {New TextLikeOperand(secondaryOperand, conditionType)})
    End Sub
    Public Shared Sub BuildLikeCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand() As String, ByVal conditionType As LikeOperatorType)
        ' Builds one TextLikeOperand per string, all with the same match type. A Nothing array
        ' makes Select throw ArgumentNullException.
        condition.InitializeCondition(primaryOperand, [Operator].Like, New Object() {secondaryOperand.Select(Function(operand) New TextLikeOperand(operand, conditionType)).ToArray()})
    End Sub
    Public Shared Sub BuildLikeCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As String)
        ' Without an explicit type, the match type defaults to Contains.
        condition.InitializeCondition(primaryOperand, [Operator].Like, New Object() {New TextLikeOperand(secondaryOperand, LikeOperatorType.Contains)})
    End Sub
    Public Shared Sub BuildLikeCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand() As String)
        condition.InitializeCondition(primaryOperand, [Operator].Like, New Object() {secondaryOperand.Select(Function(operand) New TextLikeOperand(operand, LikeOperatorType.Contains)).ToArray()})
    End Sub

End Class
End Namespace
