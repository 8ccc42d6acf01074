' Builds DataTables from data readers. DataTableClone turns the reader's schema into empty columns
' and drops hidden ones. GetDataTableFromDataReaderAsync then fills such a table with one row per
' async read.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
	''' <summary>
	''' Generates DataTables and adds rows
	''' </summary>
	Module DataTableFactory
		Const HIDDEN_COL As String = "IsHidden"

		Friend Function DataTableClone(ByVal reader As IDataReader) As DataTable
			Dim returnDataTable As New DataTable()

			' A null reader or a null schema gives an empty table with no columns.
			Dim schema As DataTable = If(reader?.GetSchemaTable(), Nothing)

			If schema Is Nothing Then
				Return returnDataTable
			End If

			' A schema row is kept when IsHidden is DBNull or False, and dropped when it is True.
			Dim columns As DataColumn() = (From r As DataRow In schema.Rows.Cast(Of DataRow)()
										   Where r(HIDDEN_COL) Is DBNull.Value OrElse Not CBool(r(HIDDEN_COL))
										   Select r.ToDataColumn()).ToArray()
			returnDataTable.Columns.AddRange(columns)
			Return returnDataTable
		End Function

		<Runtime.CompilerServices.Extension()>
		Private Function ToDataColumn(ByVal potentialColumn As DataRow) As DataColumn
			Dim col As New DataColumn()
			With col
				' Only nullability, name and type are copied from the schema row.
				.AllowDBNull = CBool(potentialColumn("AllowDBNull"))
				.ColumnName = CStr(potentialColumn("ColumnName"))
				.DataType = DirectCast(potentialColumn("DataType"), Type)
			End With
			Return col
		End Function

		Friend Async Function GetDataTableFromDataReaderAsync(ByVal reader As SqlDataReader, ByVal cancelSource As Threading.CancellationToken) As Task(Of DataTable)
			If reader Is Nothing Then
				Return Nothing
			End If
			Dim returnTable As DataTable = DataTableClone(reader)
			If returnTable Is Nothing Then
				Return returnTable
			End If

			Dim fieldCount As Integer = returnTable.Columns.Count

			If reader.HasRows Then
				' The token goes to ReadAsync, so cancellation can stop the loop between rows.
				While Await reader.ReadAsync(cancelSource)
					' The array is sized to the visible column count, and GetValues fills at most
					' that many values from the start of the current row.
					Dim row As Object() = New Object(fieldCount - 1) {}
					reader.GetValues(row)

					returnTable.Rows.Add(row)
				End While
			End If

			Return returnTable
		End Function

	End Module
End Namespace
