Namespace Data
    ''' <summary>
    ''' Immutable pairing of a column with a sort direction. Both are fixed by the constructor,
    ''' which does not check the column for Nothing.
    ''' </summary>
    Public Class SortCondition
        Public Sub New(ByVal column As RowFilter.DataColumn, ByVal direction As SortDirection)
            _column = column
            _direction = direction
        End Sub

        Private _column As RowFilter.DataColumn
        Public ReadOnly Property Column() As RowFilter.DataColumn
            Get
                Return _column
            End Get
        End Property

        Private _direction As SortDirection
        Public ReadOnly Property Direction() As SortDirection
            Get
                Return _direction
            End Get
        End Property

        ''' <summary>
        ''' Ascending is the enum's zero value and so the default for an unset SortDirection.
        ''' </summary>
        Public Enum SortDirection
            Ascending
            Descending
        End Enum

    End Class
End Namespace
