Namespace Query
''' <summary>
''' Shared helpers that set up a Condition by passing a field, an operator and a one-element value
''' array to InitializeCondition. The Create function uses two of these helpers to place one
''' Condition inside another.
''' </summary>
Public Class ObjectsConditionBuilder
    Public Shared Sub BuildCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal subConditions As Condition)
        condition.InitializeCondition(field, [Operator].EqualTo, New Object() {subConditions})
    End Sub
    Public Shared Sub BuildInAnyOfTheseCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal objectIds() As Int32)
        ' The whole ids array is wrapped as a single value, so InitializeCondition receives a
        ' one-element array whose only element is the array of ids.
        condition.InitializeCondition(field, [Operator].In, New Object() {objectIds})
    End Sub
    Public Shared Sub BuildAllOfTheseCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal objectIds() As Int32)
        ' The value has the same shape as in the In builder; only the operator differs.
        condition.InitializeCondition(field, [Operator].EqualTo, New Object() {objectIds})
    End Sub

    ''' <summary>
    ''' The inner condition tests the field In the ids, and the outer condition tests the same field
    ''' EqualTo that inner condition.
    ''' </summary>
    Public Shared Function CreateInAnyOfTheseCondition(ByVal [field] As ViewFieldInfo, ByVal objectIds() As Integer) As Condition
        Dim condition As New Condition()
        Dim subCondition As New Condition()
        BuildInAnyOfTheseCondition(subCondition, field, objectIds)
        BuildCondition(condition, field, subCondition)
        Return condition
    End Function

End Class
End Namespace
