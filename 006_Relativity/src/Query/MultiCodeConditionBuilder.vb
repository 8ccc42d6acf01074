' Declares no members, inheriting everything from CodeConditionBuilder.
Namespace Query
Public Class MultiCodeConditionBuilder
    Inherits CodeConditionBuilder


End Class
End Namespace
