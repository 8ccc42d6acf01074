Namespace Data
	Public Class ReportDataView
		Inherits DataView

		Overrides Property Sort As String
			Get
				Return MyBase.Sort
			End Get
			Set(value As String)
				Dim replacedValue As String = value
				Dim escapeCharacters As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(value, "\\u([0-9A-F]{4})")
				For i = 0 To escapeCharacters.Count - 1
					replacedValue = replacedValue.Replace(escapeCharacters(i).Groups(0).Value, ChrW(Int32.Parse(escapeCharacters(i).Groups(1).Value, Globalization.NumberStyles.HexNumber)) & "")
				Next
				MyBase.Sort = replacedValue
			End Set
		End Property

		Public Sub New(tbl As DataTable)
			MyBase.New(tbl)
		End Sub

		Public Sub New(dataSet As DataSet)
			MyBase.New(dataSet)
		End Sub
	End Class
End Namespace
