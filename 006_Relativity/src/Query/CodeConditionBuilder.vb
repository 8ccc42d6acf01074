Namespace Query
Public Class CodeConditionBuilder
    Inherits ConditionBuilderBase

    Public Shared Sub BuildInAnyOfTheseCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal codeIds() As Integer)
        ' The whole id array is one operand under In. The All variant below differs only in using
        ' EqualTo.
        condition.InitializeCondition(field, [Operator].In, New Object() {codeIds})
    End Sub

    Public Shared Sub BuildAllOfTheseCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal codeIds() As Integer)
        'NOTE: This is actually equal to behavior.  If you are recieved a list of codeIds, presumably they are all selected.
        'This is inline with aggregate behavior on our mass field classes.
        condition.InitializeCondition(field, [Operator].EqualTo, New Object() {codeIds})
    End Sub

End Class
End Namespace
