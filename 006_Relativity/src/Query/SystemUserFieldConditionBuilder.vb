' Shadows the inherited EqualTo builders with a single Int32 overload. Through this class only the
' integer form resolves, while the In and Like builders are still inherited.
Namespace Query
Public Class SystemUserFieldConditionBuilder
    Inherits GenericTextConditionBuilder

#Region " Builders "
    Public Shared Shadows Sub BuildEqualToCondition(ByVal condition As Condition, ByVal primaryOperand As ViewFieldInfo, ByVal secondaryOperand As Int32)
        condition.InitializeCondition(primaryOperand, [Operator].EqualTo, New Object() {secondaryOperand})
    End Sub
#End Region

End Class
End Namespace
