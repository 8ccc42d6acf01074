' Takes all its condition-building behavior from ComparableCollectionConditionBuilder, specialized
' to Decimal.
Namespace Query
Public Class DecimalConditionBuilder
    Inherits ComparableCollectionConditionBuilder(Of Decimal)
End Class
End Namespace
