' Builds an In condition matching the field against the given edit ACL ids, passed as one array
' operand.
Namespace Query
Public Class SecurityConditionBuilder
    Public Shared Sub BuildHasEditFilterCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal editAclIds() As Int32)
        condition.InitializeCondition(field, [Operator].In, New Object() {editAclIds})
    End Sub
End Class
End Namespace
