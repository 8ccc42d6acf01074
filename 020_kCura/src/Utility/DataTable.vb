Option Explicit On 
Option Strict On

Imports System.Text
Imports System.IO
Imports kCura.Utility.Extensions

Namespace Utility
Public Class DataTable

	''' <summary>
	''' Formats a DataTable to a string.
	''' </summary>
	''' <param name="dt">The dataTable to format.</param>
	''' <param name="includeHeader">States whether to include the headers.</param>
	''' <returns>Formatted dataTable as string.</returns>
	Public Shared Function ToCsv(ByVal dt As System.Data.DataTable, ByVal includeHeader As Boolean) As String
		Dim returnValue As StringBuilder = New StringBuilder

		If includeHeader Then returnValue.Append(GetHeaderToCsv(dt))
		returnValue.Append(GetRowsToCsv(dt))

		Return returnValue.ToString()
	End Function

	''' <summary>
	''' Formats header of dataTable to string
	''' </summary>
	''' <param name="dt">DataTable to format.</param>
	''' <returns>Formatted header as string.</returns>
	Public Shared Function GetHeaderToCsv(ByVal dt As System.Data.DataTable) As String
		Dim returnValue As New StringBuilder
		Dim header = New ArrayList
		For Each column As DataColumn In dt.Columns
			header.Add(Strings.ToCsvCellContents(column.ColumnName))
		Next
		returnValue.Append(header.ToDelimitedString(",", """", "{0}") & vbNewLine)
		Return returnValue.ToString()
	End Function

	''' <summary>
	''' Formats rows of a dataTable to string.
	''' </summary>
	''' <param name="dt">DataTable to format.</param>
	Public Shared Function GetRowsToCsv(ByVal dt As System.Data.DataTable) As String
		Dim returnValue As New StringBuilder
		For Each row As DataRow In dt.Rows
			Dim arr As New ArrayList
			For Each column As DataColumn In dt.Columns
				' DBNull becomes an empty cell. Other values use ToString, so dates and numbers
				' follow the current culture.
				arr.Add(Strings.ToCsvCellContents(row(column.ColumnName).ToString))
			Next
			returnValue.Append(arr.ToDelimitedString(",", """", "{0}") & vbNewLine)
		Next
		Return returnValue.ToString()
	End Function

	''' <summary>
	''' Gets the values of a column as a Int32 array 
	''' </summary>
	''' <param name="dataTable">Data table</param>
	''' <param name="fieldName">Field name</param>
	Public Shared Function DataTableToInt32Array(dataTable As System.Data.DataTable, fieldName As String) As Integer()
		If dataTable.Rows.Count = 0 Then
			Return New Integer() {}
		Else
			Dim dataArray(dataTable.Rows.Count - 1) As Integer
			For i As Integer = 0 To dataTable.Rows.Count - 1
				' A DBNull or non-numeric cell throws InvalidCastException. An empty table returns
				' an empty array, never Nothing.
				dataArray(i) = CType(dataTable.Rows(i)(fieldName), Integer)
			Next
			Return dataArray
		End If
	End Function

	''' <summary>
	''' Converts string to datatable.
	''' </summary>
	''' <param name="stream">Stream to convert.</param>
	''' <returns>Converted datatable.</returns>
	''' <remarks>Requires that all rows have the same number of columns</remarks>
	Public Shared Function CsvToDataTable(ByVal stream As System.IO.Stream) As System.Data.DataTable
		Dim dt As New System.Data.DataTable
		' Disposing the reader also closes the caller's stream.
		Using sr As New StreamReader(stream)
			Dim text As New StringBuilder
			Dim tempText As String
			Dim quoteCount As Integer = 0
			' Physical lines are joined until the count of double quotes is even, so a quoted
			' field with a line break stays one record. Escaped "" pairs keep the count even. An
			' unbalanced quote takes in the rest of the stream.
			Do
				tempText = sr.ReadLine
				If text.Length > 0 Then text.AppendLine()
				text.Append(tempText)
				If Not String.IsNullOrEmpty(tempText) Then
					quoteCount += tempText.Count(Function(x) x = """")
				End If
			Loop While Not sr.EndOfStream AndAlso quoteCount Mod 2 = 1
			' The first record gives the column names, and every column is typed String. A
			' repeated name throws DuplicateNameException.
			For Each itm As String In Strings.SplitCsvString(text.ToString)
				dt.Columns.Add(itm)
			Next
			Do Until sr.EndOfStream
				text.Clear()
				quoteCount = 0
				Do
					tempText = sr.ReadLine
					' AppendLine inserts Environment.NewLine, so a line break inside a quoted
					' field comes back as that sequence whatever the file used.
					If text.Length > 0 Then text.AppendLine()
					text.Append(tempText)
					If Not String.IsNullOrEmpty(tempText) Then
						quoteCount += tempText.Count(Function(x) x = """")
					End If
				Loop While Not sr.EndOfStream AndAlso quoteCount Mod 2 = 1
				Dim array() As String = Strings.SplitCsvString(text.ToString)
				' Passing True accepts changes, so loaded rows are Unchanged. A record with more
				' fields than columns throws ArgumentException.
				dt.LoadDataRow(array, True)
			Loop
		End Using
		Return dt
	End Function
End Class
End Namespace
