Imports kCura.Data.RowFilter
Imports kCura.Utility

Namespace KCuraTests
	Public Class RulesTests

		' K3: CIDR prefixes and masks, octet ranges and wildcards against one client address.
		<Theory>
		<InlineData("10.1.2.3", "10.0.0.0/8", True)>
		<InlineData("11.1.2.3", "10.0.0.0/8", False)>
		<InlineData("172.16.0.5", "0.0.0.0/0", True)>
		<InlineData("10.0.7.1", "10.0.0.0/255.255.0.0", True)>
		<InlineData("10.0.0.15", "10.0.0.[10-20]", True)>
		<InlineData("10.0.0.21", "10.0.0.[10-20]", False)>
		<InlineData("10.0.7.1", "10.0.*.*", True)>
		<InlineData("10.0.7.1:5000", "10.0.7.1", True)>
		<InlineData("10.0.7.2", "not an address/8", False)>
		Public Sub TrustedAddressMatching(client As String, trusted As String, expected As Boolean)
			Assert.Equal(expected, New TrustedIPHelper().IsClientIPAddressTrusted("192.168.9.9" & Environment.NewLine & trusted, True, client))
		End Sub

		<Fact>
		Public Sub EmptyListTrustsAllUnlessForced()
			Assert.True(New TrustedIPHelper().IsClientIPAddressTrusted("", False, "1.2.3.4"))
			Assert.False(New TrustedIPHelper().IsClientIPAddressTrusted("", True, "1.2.3.4"))
		End Sub

		' K2: row-filter conditions become WHERE text.
		<Theory>
		<InlineData(OperatorEnum.Equals, "O'Brien", "(Name = 'O''Brien')")>
		<InlineData(OperatorEnum.BeginsWith, "Sm", "(Name like 'Sm*')")>
		<InlineData(OperatorEnum.Contains, "a%b", "(Name like '*a[%]b*')")>
		Public Sub RowFilterText(op As OperatorEnum, value As String, expected As String)
			Dim condition As New Condition()
			condition.Add(New DataColumn("Name"))
			condition.Add(New [Operator](op))
			condition.Add(New LiteralValue(value))
			Assert.Equal(" " & expected, New SQLFilterGenerator().Generate(condition, False))
		End Sub

		<Fact>
		Public Sub RowFilterNestsConditions()
			Dim left As New Condition()
			left.Add(New DataColumn("A"))
			left.Add(New [Operator](OperatorEnum.Is))
			left.Add(New NullValue())
			Dim both As New Condition()
			both.Add(left)
			both.Add(New [Operator](OperatorEnum.LogicalOr))
			both.Add(New DataColumn("B"))
			both.Add(New [Operator](OperatorEnum.IsGreaterThan))
			both.Add(New LiteralValue("true", LiteralValue.DataTypeEnum.Boolean))
			Assert.Equal(" ( (A IS NULL) Or B > 1)", New SQLFilterGenerator().Generate(both, False, ""))
		End Sub

		' K2: a data view grouped by a field lists each value once with its count, and expanding a
		' group lists its rows under it.
		<Fact>
		Public Sub DataViewGrouping()
			Dim table As New System.Data.DataTable()
			table.Columns.Add("Company")
			table.Columns.Add("Id")
			table.Rows.Add("B", "1")
			table.Rows.Add("A", "2")
			table.Rows.Add("B", "3")
			Dim view As New kCura.Data.DataView(table)
			view.GroupByField = New kCura.Data.GroupByFieldInfo With {.Name = "Company"}
			Assert.Equal(2, view.Count)
			Assert.Equal(2, view.UniqueValuesCount("Company", "B"))
			Assert.True(view(0).IsGroupHeader)
			view.GroupByExpandedFields = "xBþ"
			Assert.Equal(4, view.Count)
			Assert.Equal("3", view(3)("Id"))
			' Reading a group's row leaves the view's own rows to Find; a value not there is not found.
			Assert.Equal(1, view.Find("2", "Id"))
			Assert.Equal(-1, view.Find("9", "Id"))
			' A view made from a data set lists its rows all the same.
			Dim data As New System.Data.DataSet()
			data.Tables.Add(table)
			Assert.Equal(3, New kCura.Data.DataView(data).ToDataSet().Tables(0).Rows.Count)
		End Sub

		' K2: empty cells: a multi-value field's empty group lists them, and reading or searching
		' them gives no error.
		<Fact>
		Public Sub DataViewEmptyCells()
			Dim table As New System.Data.DataTable()
			table.Columns.Add("Tags")
			table.Columns.Add("Id")
			table.Rows.Add(";red;", "1")
			table.Rows.Add(DBNull.Value, DBNull.Value)
			Dim view As New kCura.Data.DataView(table)
			Assert.Equal(-1, view.IndexByField("blue", "Tags"))
			view.GroupByField = New kCura.Data.GroupByFieldInfo With {.Name = "Tags", .IsMultiValue = True, .MultiValueDelimiter = ";"}
			view.GroupByExpandedFields = "xþ"
			Dim row As kCura.Data.DataRowBase = view(view.UnderlyingGroupByDataSource.IndexOf("þ0þ"))
			Assert.Null(kCura.Data.ReadAsTypeIfColumnExists(Of String)(row, "Id"))
		End Sub

	End Class
End Namespace
