' Two builders over the same parent id array that differ only in operator. The selected-parent
' list uses EqualTo and the full-ancestor variant uses In.
Namespace Query
Public Class ScopeConditionBuilder
    Public Shared Sub BuildSelectedParentListCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal selectedParentArtifactIds() As Int32)
        condition.InitializeCondition(field, [Operator].EqualTo, New Object() {selectedParentArtifactIds})
    End Sub
    Public Shared Sub BuildFullAncestorCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal selectedParentArtifactIds() As Int32)
        condition.InitializeCondition(field, [Operator].In, New Object() {selectedParentArtifactIds})
    End Sub

End Class
End Namespace
