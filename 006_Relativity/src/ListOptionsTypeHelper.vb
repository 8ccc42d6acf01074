''' <summary>
''' Parses button-visibility names and builds a table of option rows, each with a label, a value
''' from "0" to "9" and a checked flag.
''' </summary>
Public Class ListOptionsTypeHelper

	Public Shared Function Parse(ByVal toParse As String) As Relativity.ButtonVisibility
		Return CType([Enum].Parse(GetType(Relativity.ButtonVisibility), toParse), Relativity.ButtonVisibility)
	End Function

	Public Shared Function GetAllToPopulateCheckBoxList() As DataTable
		'CheckBox values
		Dim dt As DataTable = New DataTable
		dt.Columns.Add("Name")
		dt.Columns.Add("Value")
		' All three columns are untyped strings, so IsChecked holds the text "True" and every row
		' starts checked.
		dt.Columns.Add("IsChecked")
		'Add all rows
		dt.Rows.Add("Show New", "0", Boolean.TrueString)
		'Add all the rows here
		dt.Rows.Add("Show Delete", "1", Boolean.TrueString)
		dt.Rows.Add("Show Link", "2", Boolean.TrueString)
		dt.Rows.Add("Show Unlink", "3", Boolean.TrueString)
		dt.Rows.Add("Show Add Link", "4", Boolean.TrueString)
		dt.Rows.Add("Show Edit", "5", Boolean.TrueString)
		dt.Rows.Add("Show Replace", "6", Boolean.TrueString)
		dt.Rows.Add("Show Copy", "7", Boolean.TrueString)
		dt.Rows.Add("Allow Rename", "8", Boolean.TrueString)
		dt.Rows.Add("Show Tally/Sum/Average", "9", Boolean.TrueString)
		Return dt
	End Function

End Class
