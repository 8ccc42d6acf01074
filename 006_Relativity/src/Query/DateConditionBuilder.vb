' Turns date comparisons into conditions. Each method clears the target condition and stores the
' field, an operator and then any date or month constant operands, in that order. Equality accepts
' either a date or a month constant, while the ordered comparisons take only a date constant.
' Between stores its two bounds as separate operand terms. Not-set has no operator of its own; it
' is an IsSet condition with Negate turned on.
Namespace Query
Public Class DateConditionBuilder
    Inherits ConditionBuilderBase

    Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As DateConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
    End Sub
    Public Shared Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As MonthConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
    End Sub
    Public Shared Sub BuildGreaterThanCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As DateConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].GreaterThan, New Object() {secondaryOperand})
    End Sub


    Public Shared Sub BuildGreaterThanEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As DateConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].GreaterThanEqualTo, New Object() {secondaryOperand})
    End Sub
    Public Shared Sub BuildLessThanCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As DateConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].LessThan, New Object() {secondaryOperand})
    End Sub

    Public Shared Sub BuildLessThanEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As DateConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].LessThanEqualTo, New Object() {secondaryOperand})
    End Sub
    ''' <summary>
    ''' Bound order matters: the lower bound is the first additional operand and the upper bound is
    ''' the second.
    ''' </summary>
    Public Shared Sub BuildBetweenCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal lowerBoundOperand As DateConstantOperand, ByVal upperBoundOperand As DateConstantOperand)
        condition.InitializeCondition(primaryOperand, [Operator].Between, New Object() {lowerBoundOperand, upperBoundOperand})
    End Sub

    Public Shared Sub BuildNotSetCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo)
        condition.InitializeCondition(primaryOperand, [Operator].IsSet)
        ' InitializeCondition resets only the terms, so Negate keeps whatever value it already
        ' had. Setting it here turns the IsSet test into not set, and the other builders leave
        ' Negate as they find it.
        condition.Negate = True
    End Sub

End Class
End Namespace
