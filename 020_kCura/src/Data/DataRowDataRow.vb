' Adapts a System.Data.DataRow to DataRowBase, or stands in as a group header that carries a group
' value, a member count and an expanded flag in place of a row. The public constructor wraps a
' row. The Friend constructor builds a header, and on a header every Item read, by index or by
' name, returns the group value. The other members read the wrapped row or its table.
Namespace Data
Public Class DataRowDataRow
    Inherits DataRowBase

    Private _row As System.Data.DataRow
    ''' <summary>
    ''' True only for instances made by the header constructor; a header wraps no row.
    ''' </summary>
    Private _groupHeader As Boolean
    Private _groupValue As Object
    Private _groupCount As Integer
    Private _groupExpanded As Boolean

    Sub New(ByVal row As System.Data.DataRow)
        Me._row = row
    End Sub

    Friend Sub New(ByVal groupValue As Object, ByVal groupCount As Integer, ByVal isExpanded As Boolean)
        Me._groupHeader = True
        Me._groupValue = groupValue
        Me._groupCount = groupCount
        Me._groupExpanded = isExpanded
    End Sub

    Public Overrides Property Item(ByVal index As Integer) As Object
        Get
            If Me._groupHeader Then
                Return Me._groupValue
            Else
                Return Me._row.Item(index)
            End If
        End Get
        Set(ByVal Value As Object)
            Me._row.Item(index) = Value
        End Set
    End Property

    Public Overrides Property Item(ByVal fieldName As String) As Object
        Get
            If Me._groupHeader Then
                Return Me._groupValue
            Else
                Return Me._row.Item(fieldName)
            End If
        End Get
        Set(ByVal Value As Object)
            Me._row.Item(fieldName) = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Contains(ByVal fieldName As String) As Boolean
        Get
            ' Checks the table's schema, so a column counts as present even when this row's cell
            ' is null.
            Return Me._row.Table.Columns.Contains(fieldName)
        End Get
    End Property

    Public Overrides ReadOnly Property IsGroupHeader() As Boolean
        Get
            Return Me._groupHeader
        End Get
    End Property

    Public Overrides ReadOnly Property GroupHeaderCount() As Integer
        Get
            Return Me._groupCount
        End Get
    End Property

    Public Overrides ReadOnly Property IsGroupExpanded() As Boolean
        Get
            Return Me._groupExpanded
        End Get
    End Property

    Public ReadOnly Property Row() As System.Data.DataRow
        Get
            Return Me._row
        End Get
    End Property

    Public Overrides ReadOnly Property GetPreviousRow() As DataRowBase
        Get
            ' The position comes from the table's Rows collection, which is table order, not the
            ' sort or filter of any view; the first row gives Nothing.
            Dim ind As Integer = Me._row.Table.Rows.IndexOf(Me._row)
            Dim prevRow As System.Data.DataRow
            If ind > 0 Then
                prevRow = Me._row.Table.Rows.Item(ind - 1)
                ' The previous row comes back in a new wrapper, so repeated calls give distinct
                ' objects.
                Return New DataRowDataRow(prevRow)
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
End Namespace
