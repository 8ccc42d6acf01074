Imports kCura.Data.RowDataGateway

Namespace Data
	''' <summary>
	''' Wraps either one DataRowView or, as a group header, a group value with its item count and
	''' expanded state; the group constructor leaves the view row unset.
	''' </summary>
	Public Class DataRow
        Inherits DataRowBase

        ''' <summary>
        ''' The wrapped view row, set only by the public constructor.
        ''' </summary>
        Private _row As System.Data.DataRowView
        Private _groupHeader As Boolean
        Private _groupValue As Object
        Private _groupCount As Integer
        Private _groupExpanded As Boolean

#Region "constructors"

        Public Sub New(ByVal row As System.Data.DataRowView)
            _row = row
        End Sub

        ''' <summary>
        ''' Friend, so only code in this assembly can build group headers; every wrapper made by the
        ''' public constructor has _groupHeader False.
        ''' </summary>
        Friend Sub New(ByVal groupValue As Object, ByVal groupCount As Integer, isExpanded As Boolean)
            _groupHeader = True
            _groupValue = groupValue
            _groupCount = groupCount
            _groupExpanded = isExpanded
        End Sub
#End Region


        ''' <summary>
        ''' A group header returns its group value for any index, while a data row reads the wrapped
        ''' view row.
        ''' </summary>
        Default Public Overrides Property Item(ByVal index As Integer) As Object
            Get
                If _groupHeader Then Return _groupValue
                Return _row.Item(index)
            End Get
            Set(ByVal value As Object)
                _row.Item(index) = value
            End Set
        End Property
        Default Public Overrides Property Item(ByVal fieldName As String) As Object
            Get
                If _groupHeader Then
                    Return _groupValue
                Else
                    Return _row.Item(fieldName)
                End If
            End Get
            Set(ByVal value As Object)
                _row.Item(fieldName) = value
            End Set
        End Property
        ''' <summary>
        ''' Checks the view's table schema for the column name, whatever value this row holds.
        ''' </summary>
        Public Overrides ReadOnly Property Contains(ByVal fieldName As String) As Boolean
            Get
                Return _row.DataView.Table.Columns.Contains(fieldName)
            End Get
        End Property
        Public Overrides ReadOnly Property IsGroupHeader() As Boolean
            Get
                Return _groupHeader
            End Get
        End Property
        Public Overrides ReadOnly Property GroupHeaderCount() As Integer
            Get
                Return _groupCount
            End Get
        End Property
		Public Overrides ReadOnly Property IsGroupExpanded() As Boolean
			Get
				Return _groupExpanded
			End Get
		End Property
		Public ReadOnly Property InnerDataRow() As System.Data.DataRow
			Get
				Return _row.Row
			End Get
		End Property
		''' <summary>
		''' Position in the underlying table's Rows, which can differ from the position in a sorted
		''' or filtered view.
		''' </summary>
		Public ReadOnly Property OriginalTableIndex() As Integer
			Get
				Dim dtr As System.Data.DataRow = _row.Row
				Return dtr.Table.Rows.IndexOf(dtr)
			End Get
		End Property
		''' <summary>
		''' Finds this row's position in its view by reference and wraps the view row just before
		''' it; returns Nothing when the view is empty, this row is first, or it is not found.
		''' Example: at view position 3 the result wraps view item 2.
		''' </summary>
		Public Overrides ReadOnly Property GetPreviousRow() As DataRowBase
			Get
				Dim v As System.Data.DataView = _row.DataView
				If v.Count = 0 Then Return Nothing
				Dim retval As DataRow = Nothing
				' A linear scan, so each call costs up to the view's row count.
				For i As Integer = 0 To _row.DataView.Count - 1
					If v.Item(i) Is _row AndAlso i <> 0 Then
						retval = New DataRow(v.Item(i - 1))
						Exit For
					End If
				Next
				Return retval
			End Get
		End Property
	End Class

	''' <summary>
	''' Abstract row contract: indexed access by position or field name, column lookup, group-header
	''' state and the preceding row.
	''' </summary>
	Public MustInherit Class DataRowBase
		''' <summary>
		''' Handles column types between SQL and .NET framework, see: http://msdn2.microsoft.com/en-us/library/cc716729(VS.80).aspx
		''' </summary>
		Default Public MustOverride Property Item(ByVal index As Integer) As Object
		''' <summary>
		''' Handles column types between SQL and .NET framework, see: http://msdn2.microsoft.com/en-us/library/cc716729(VS.80).aspx
		''' </summary>
		''' <value>Name of the field to get/set value of</value>
		Default Public MustOverride Property Item(ByVal fieldName As String) As Object
		Public MustOverride ReadOnly Property Contains(ByVal fieldName As String) As Boolean
		Public MustOverride ReadOnly Property IsGroupHeader() As Boolean
		Public MustOverride ReadOnly Property IsGroupExpanded() As Boolean
		Public MustOverride ReadOnly Property GroupHeaderCount() As Integer
		Public MustOverride ReadOnly Property GetPreviousRow() As DataRowBase
	End Class
End Namespace
