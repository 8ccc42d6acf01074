Imports kCura.Data.DataView
Imports System.Data.SqlClient
Namespace Data
	Public Class Helper
		Public Const CODEARTIFACT_PARTITION_TABLE_PREFIX As String = "ZCodeArtifact_"
		Public Const OFF_TABLE_TEXT_PARTITION_TABLE_PREFIX As String = "ZText_"
		Public Const OIANNOTATION_PREFIX As String = "OIAnnotationCodeArtifact_"
		''' <summary>
		''' Orders rows depth-first from the root id. The parent and node columns must convert to
		''' Int32, and the tree must have no cycles, or the recursion never ends.
		''' </summary>
		Public Class HierarchicalDataSorter
			Private _parentColumnName As String
			Private _nodeColumnName As String
			Private _displayNameColumnName As String
			Private _rootNodeId As Int32
			Public Sub New(ByVal parentColumnName As String, ByVal nodeColumnName As String, ByVal displayNameColumnName As String, ByVal rootNodeId As Int32)
				_parentColumnName = parentColumnName
				_nodeColumnName = nodeColumnName
				_displayNameColumnName = displayNameColumnName
				_rootNodeId = rootNodeId
			End Sub
			' This class orders hiearchical tables sent in by the model and loads them into a sorted data view.  It also adds a level column which can is used to indent code names
			''' <summary>
			''' Returns a hierarchy sorted version of the passed-in datatable.  This operation takes an enormous amount of time for data sets larger than 200 rows so try and minimize the number of objects referenced in the datatable
			''' </summary>
			''' <param name="oldDataSource">The datatable which needs to be sorted</param>
			''' <param name="levelColumnName">If this value is specified, a column with this name will be added to the datasource.  When sorted, this column can be used to indent output since it indicates the level of objects in the hierarchy.</param>
			''' <returns></returns>
			''' <remarks></remarks>
			Public Function Sort(ByVal oldDataSource As DataTable, Optional ByVal levelColumnName As String = Nothing) As DataView
				' Only column names and types are copied; keys, constraints and defaults are not.
				Dim newDatasource As New DataTable
				For Each col As DataColumn In oldDataSource.Columns
					newDatasource.Columns.Add(New DataColumn(col.ColumnName, col.DataType))
				Next
				If Not levelColumnName Is Nothing AndAlso levelColumnName <> String.Empty Then
					If newDatasource.Columns.Contains(levelColumnName) Then
						Throw New Exception("Cannot add a ""level"" column with the same name as an existing column in the data source")
					Else
						newDatasource.Columns.Add(levelColumnName, GetType(Int32))
						' The level column is also added to the source table because its rows are
						' copied by ItemArray after the level is set. A second Sort on the same
						' table with the same level name therefore throws.
						oldDataSource.Columns.Add(levelColumnName, GetType(Int32))
					End If
				End If
				Return Sort(newDatasource, oldDataSource, _rootNodeId, 0, levelColumnName)
			End Function

			Private Function Sort(ByVal newDatasource As DataTable, ByVal oldDataSource As DataTable, ByVal parentId As Int32, ByVal level As Int32, ByVal levelColumnName As String) As DataView
				For Each row As System.Data.DataRow In oldDataSource.Rows
					' Every call scans all rows, so cost grows with rows times nodes, and
					' recursion depth equals tree depth.
					If CType(row.Item(_parentColumnName), Int32) = parentId Then
						'We are at the right level, append the children of this object
						If Not levelColumnName Is Nothing AndAlso levelColumnName <> String.Empty Then
							row.Item(levelColumnName) = level
						Else
							' Without a level column the source row's display name is changed in
							' place, e.g. "Foo" at level 2 becomes " -  - Foo". A DBNull name
							' throws.
							Dim obName As String = DirectCast(row.Item(_displayNameColumnName), String)
							For count As Int32 = 1 To level
								obName = " - " & obName
							Next
							row.Item(_displayNameColumnName) = obName
						End If
						' The row is added before its children are visited, giving
						' parent-then-children order.
						newDatasource.Rows.Add(row.ItemArray)
						Me.Sort(newDatasource, oldDataSource, CType(row.Item(_nodeColumnName), Int32), level + 1, levelColumnName)
					End If
				Next
				' Only the outermost call's view is used; nested calls fill the shared table and
				' their return is ignored.
				Return New DataView(newDatasource)
			End Function
		End Class
		'End hierarchical table ordering class

		''' <summary>
		''' This method is used to invert a table the makes it easy to loop over the columns
		''' </summary>
		''' <param name="toInvert">The table that must be inverted</param>
		''' <param name="pivotColumnIndex">The column which holds all of the field names AND which will not be inverted</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function InvertTable(ByVal toInvert As DataTable, ByVal pivotColumnIndex As Int32, ByVal newColumnName As String) As DataTable
			'[RowIndex Column 0 Column 1 Column 2 ... Column n]
			Dim returnTable As New DataTable
			' Each source row becomes a string column named from its pivot cell; a duplicate pivot
			' value, or one equal to newColumnName, makes Columns.Add throw.
			For Each currentRow As System.Data.DataRow In toInvert.Rows
				returnTable.Columns.Add(currentRow.Item(pivotColumnIndex).ToString)
			Next
			returnTable.Columns.Add(newColumnName)
			' Each non-pivot column becomes one row: its cells in source row order, then its own
			' name last. Three rows by four columns with one pivot gives four columns and three
			' rows.
			For Each column As DataColumn In toInvert.Columns
				If column.Ordinal <> pivotColumnIndex Then
					Dim newRow As New ArrayList
					For Each currentRow As System.Data.DataRow In toInvert.Rows
						newRow.Add(currentRow.Item(column.ColumnName))
					Next
					newRow.Add(column.ColumnName)
					returnTable.Rows.Add(newRow.ToArray)
				End If
			Next
			Return returnTable
		End Function

		Public Shared Function InvertTable(ByVal toInvert As DataTable, ByVal pivotColumnName As String, ByVal newColumnName As String) As DataTable
			Dim x As Int32
			For x = 0 To toInvert.Columns.Count - 1
				' Names match without case, and the first match wins.
				If toInvert.Columns(x).ColumnName.ToLower = pivotColumnName.ToLower Then
					Return InvertTable(toInvert, x, newColumnName)
				End If
			Next
			Throw New IndexOutOfRangeException(String.Format("The pivot column '{0}' does not exist in the source table", pivotColumnName))
		End Function

	End Class
End Namespace
