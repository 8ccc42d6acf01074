''' <summary>
''' Exposes a constant width of 450 for lookup table value columns.
''' </summary>
Public Class RelationalField

        Public Class Constants
            Public Const LOOKUP_TABLE_VALUE_COLUMN_WIDTH As Integer = 450
        End Class
    End Class
