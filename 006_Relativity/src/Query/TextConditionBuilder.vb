Namespace Query
Public Class TextConditionBuilder
    Inherits GenericTextConditionBuilder

    ''' <summary>
    ''' If the string contains special characters such as @#$%^&amp;*();,!'[]{}~+ or other characters, you must enclose the entire phrase or word containing these characters in quotes (i.e., "apples$%").
    ''' </summary>
    Public Shared Sub BuildSearchAllCondition(ByVal condition As Condition, ByVal fieldList() As ViewFieldInfo, ByVal searchQuery As String)
        ' The primary operand is Nothing because the searched fields travel inside the
        ' TextSearchOperand. fieldList is used as given.
        condition.InitializeCondition(Nothing, [Operator].Search, New Object() {New TextSearchOperand(searchQuery, fieldList)})
    End Sub

    '''<summary>
    ''' If the string contains special characters such as @#$%^&amp;*();,!'[]{}~+ or other characters, you must enclose the entire phrase or word containing these characters in quotes (i.e., "apples$%").
    ''' </summary>
    Public Shared Sub BuildSearchCondition(ByVal condition As Condition, ByVal field As ViewFieldInfo, ByVal searchQuery As String)
        condition.InitializeCondition(Nothing, [Operator].Search, New Object() {New TextSearchOperand(searchQuery, New ViewFieldInfo() {field})})
    End Sub

    ''' <summary>
    ''' If the string contains special characters such as @#$%^&amp;*();,!'[]{}~+ or other characters, you must enclose the entire phrase or word containing these characters in quotes (i.e., "apples$%").
    ''' </summary>
    Public Shared Sub BuildSearchCondition(ByVal condition As Condition, ByVal textSearch As TextSearchOperand)
        ' The caller's operand is used unchanged, including its fields and query text.
        condition.InitializeCondition(Nothing, [Operator].Search, New Object() {textSearch})
    End Sub

End Class
End Namespace
