' Builds a single-table DataSet whose columns are each typed String or Int32 and whose rows hold
' one to three values. Columns must be added before rows: AddColumn records each column's type by
' position, and AddValue reads that type back to convert each value of a row. Only positions 0 to
' 2 keep their recorded type; any later position is read back as String. BuildDataSet wraps the
' table that rows were written into.
Option Explicit On
Option Strict On

Namespace Utility
Public Class DataSetFactory
	Private _dt As New System.Data.DataTable
	Public Enum DataType
		[String]
		[Integer]
	End Enum
	''' <summary>
	''' Per-column types for positions 0, 1 and 2, set by SetColumnType and read by GetColumnType.
	''' </summary>
	Private _fieldType0, _fieldType1, _fieldType2 As DataType
	''' <summary>
	''' Position the next added column takes; it increases on every AddColumn call.
	''' </summary>
	Private _columnCount As Int32

    Public Function BuildDataSet() As DataSet
        Dim ds As New DataSet()
        ' The same table instance is added, and a DataTable can belong to only one DataSet, so
        ' this method should be called once.
        ds.Tables.Add(_dt)
        Return ds
    End Function

	Public Sub AddColumn(ByVal name As String, ByVal valueDataType As DataType)
        Select Case valueDataType
            Case DataType.String
                _dt.Columns.Add(name, System.Type.GetType("System.String"))
                SetColumnType(_columnCount, valueDataType)
            Case DataType.Integer
                _dt.Columns.Add(name, System.Type.GetType("System.Int32"))
                SetColumnType(_columnCount, valueDataType)
        End Select
        _columnCount += 1
    End Sub

	Public Sub AddRow(ByVal value1 As Object)
        Dim dr As DataRow = _dt.NewRow
        AddValue(dr, 0, value1)
        _dt.Rows.Add(dr)
    End Sub

	Public Sub AddRow(ByVal value1 As Object, ByVal value2 As Object)
        Dim dr As DataRow = _dt.NewRow
        AddValue(dr, 0, value1)
        AddValue(dr, 1, value2)
        _dt.Rows.Add(dr)
    End Sub

	Public Sub AddRow(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As Object)
        Dim dr As DataRow = _dt.NewRow
        AddValue(dr, 0, value1)
        AddValue(dr, 1, value2)
        AddValue(dr, 2, value3)
        _dt.Rows.Add(dr)
    End Sub

	Private Sub AddValue(ByVal row As DataRow, ByVal columnIndex As Int32, ByVal value As Object)
        Select Case GetColumnType(columnIndex)
            Case DataType.String
                ' A DBNull value leaves the cell unset, so it stays null. For example, with
                ' columns Id (Integer) and Name (String), AddRow("7", DBNull.Value) stores 7 as
                ' Int32 and leaves Name null.
                If Not value Is DBNull.Value Then
                    row(columnIndex) = CStr(value)
                End If
            Case DataType.Integer
                If Not value Is DBNull.Value Then
                    row(columnIndex) = CInt(value)
                End If
        End Select
    End Sub

	Private Sub SetColumnType(ByVal columnIndex As Int32, ByVal valueDataType As DataType)
        Select Case columnIndex
            Case 0
                _fieldType0 = valueDataType
            Case 1
                _fieldType1 = valueDataType
            Case 2
                _fieldType2 = valueDataType
        End Select
    End Sub

	Private Function GetColumnType(ByVal columnIndex As Int32) As DataType
        Select Case columnIndex
            Case 0
                Return _fieldType0
            Case 1
                Return _fieldType1
            Case 2
                Return _fieldType2
            ' Positions past 2 have no stored type, so their values are converted with CStr.
            Case Else
                Return DataType.String
        End Select
    End Function
End Class
End Namespace
