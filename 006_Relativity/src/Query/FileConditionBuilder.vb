' Adds no members; file fields use whatever GenericTextConditionBuilder provides.
Namespace Query
Public Class FileConditionBuilder
Inherits GenericTextConditionBuilder

End Class
End Namespace
