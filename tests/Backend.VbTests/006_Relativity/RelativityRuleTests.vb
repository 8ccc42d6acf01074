Imports System.ComponentModel
Imports Relativity
Imports Relativity.Query

Namespace RelativityTests
	Public Class RelativityRuleTests

		''' <summary>
		''' Builds "name = 1". Type defaults to Integer; passing Objects changes how Not treats the
		''' result.
		''' </summary>
		Private Shared Function Eq(name As String, Optional type As FieldTypeHelper.FieldType = FieldTypeHelper.FieldType.Integer) As Condition
			Dim c As New Condition
			ComparableConditionBuilder(Of Integer).BuildEqualToCondition(c, RelativityJobTests.Field(name, type), 1)
			Return c
		End Function

		''' <summary>
		''' Enumerating a Condition yields its sub-conditions alternating with BooleanOperator
		''' values, so odd indexes hold operators.
		''' </summary>
		Private Shared Function Terms(c As Object) As List(Of Object)
			Return DirectCast(c, Condition).Cast(Of Object)().ToList()
		End Function

		<Fact>
		Public Sub Invert_KeepsAndBeforeOrAndSwapsTheOperators()
			Dim flat As New Condition
			flat.Add(Eq("A"))
			' Add with an operator appends the operator and then the condition, giving the flat
			' chain A And B Or C.
			flat.Add(BooleanOperator.And, Eq("B"))
			flat.Add(BooleanOperator.Or, Eq("C"))

			' Not ((A And B) Or C) = (Not A Or Not B) And Not C
			Dim inverted = Terms(Not flat)
			' Inversion keeps the And pair together, so the top level is [group, And, Not C].
			Assert.Equal(BooleanOperator.And, inverted(1))
			Dim group = Terms(inverted(0))
			Assert.Equal(BooleanOperator.Or, group(1))
			Assert.True(DirectCast(group(0), Condition).Negate)
			Assert.True(DirectCast(inverted(2), Condition).Negate)
			' Inverting twice sets C's Negate back to False.
			Assert.False(DirectCast(Terms((Not flat).Invert())(2), Condition).Negate)
		End Sub

		<Fact>
		Public Sub Invert_OfAnObjectsFieldOnlyNegates()
			Dim c = Eq("Tags", FieldTypeHelper.FieldType.Objects)
			Dim inverted = Not c
			Assert.True(inverted.Negate)
			' For an Objects field, Not only sets Negate; the terms stay equal to the original's.
			Assert.Equal(Terms(c), Terms(inverted))
		End Sub

		<Fact>
		Public Sub TextInBuilderUsesTheInOperator()
			Dim c As New Condition
			GenericTextConditionBuilder.BuildInCondition(c, RelativityJobTests.Field("Custodian", FieldTypeHelper.FieldType.Varchar), {"a", "b"})
			' Given a list of values, the builder uses In rather than chained equalities.
			Assert.Equal([Operator].In, c.Operator)
		End Sub

		<Theory>
		<InlineData("maxdop:2000", 0, "MAXDOP 1024")>
		<InlineData("maxdop:16 MAXDOP:12", 8, "MAXDOP 8")>
		<InlineData("maxdop:0", 0, "")>
		<InlineData("hashjoin:true hashjoin:false", 0, "")>
		<InlineData("recompile:true fast:x fast:10 unknown:1 waitfor:5", 0, "FAST 10|RECOMPILE")>
		Public Sub Options_ParseCoalescesTheHints(text As String, configMaxDop As Integer, expected As String)
			' Traced cases: 2000 with config 0 becomes 1024. 16 then 12 with config 8 gives 8.
			' maxdop:0 gives no hint. A later hashjoin:false cancels the earlier true. fast:x is
			' skipped and fast:10 kept. unknown and waitfor give no hint. FAST is listed before
			' RECOMPILE.
			Assert.Equal(expected, String.Join("|", Options.Parse(text).GetQueryHintString(configMaxDop)))
		End Sub

		<Fact>
		Public Sub Options_ParseReadsWaitForAndFlags()
			Dim parsed = Options.Parse("waitfor:30 waitfor:60 parameterizevalues:true NoIDQueryTopClause:false")
			' The later waitfor, 60, replaces 30.
			Assert.Equal(60, parsed.WaitFor)
			Assert.True(parsed.ParameterizeValues)
			Assert.False(parsed.NoIDQueryTopClause)
			' A waitfor of 0 leaves WaitFor as Nothing.
			Assert.Null(Options.Parse("waitfor:0").WaitFor)
			' A flag that is not a boolean throws InvalidCastException rather than being skipped.
			Assert.Throws(Of InvalidCastException)(Sub() Options.Parse("ParameterizeValues:maybe"))
		End Sub

		<Fact>
		Public Sub DateRange_OfLiterals()
			' With True the range is the whole day: 2024-03-05 00:00 to 23:59:59.997, whatever the
			' hour given.
			Dim day = New DateConstantOperand(New DateTime(2024, 3, 5, 14, 0, 0), True).GetDateRange(False)
			Assert.Equal({New DateTime(2024, 3, 5), New DateTime(2024, 3, 5, 23, 59, 59, 997)}, day)
			' With False, 10:15:30 ends at 10:16:29.997, one minute less 3 ms after the start.
			Dim minute = New DateConstantOperand(New DateTime(2024, 3, 5, 10, 15, 30), False).GetDateRange(False)
			Assert.Equal(New DateTime(2024, 3, 5, 10, 16, 29, 997), minute(1))
		End Sub

		<Theory>
		<InlineData(DateConstantOperand.DateToken.ThisWeek, 7)>
		<InlineData(DateConstantOperand.DateToken.Last30Days, 30)>
		Public Sub DateRange_OfTokens(token As DateConstantOperand.DateToken, days As Integer)
			Dim range = New DateConstantOperand(token).GetDateRange(False)
			' The range spans exactly the token's number of days, and ThisWeek begins on a Monday.
			Assert.Equal(TimeSpan.FromDays(days), range(1) - range(0))
			If token = DateConstantOperand.DateToken.ThisWeek Then Assert.Equal(DayOfWeek.Monday, range(0).DayOfWeek)
		End Sub

		<Fact>
		Public Sub DateRange_OfMonthOfTokenIsRefused()
			' The MonthOf token throws ArgumentOutOfRangeException from GetDateRange.
			Assert.Throws(Of ArgumentOutOfRangeException)(Function() New DateConstantOperand(DateConstantOperand.DateToken.MonthOf).GetDateRange(False))
		End Sub

		<Fact>
		Public Sub ObjectRuleHelper_ParsesNamesAndNumbers()
			' Numeric text "10" parses to the member with that value; the lower-case text is
			' refused with ArgumentException.
			Assert.Equal(ObjectRule.OverrideViewLinkURL, ObjectRuleTypeHelper.Parse("10"))
			Assert.Throws(Of ArgumentException)(Function() ObjectRuleTypeHelper.Parse("globalbuttonvisibility"))
		End Sub

		<Fact>
		Public Sub ObjectRuleHelper_ListsEachRuleOnceUnderItsLabel()
			Dim list = ObjectRuleTypeHelper.GetAllToPopulateDropdown()
			' The dropdown holds ten distinct rule values.
			Assert.Equal(10, list.Select(Function(r) r.Value).Distinct().Count())
			For Each rule In list
				Dim member = CType(rule.Value, ObjectRule)
				Assert.True([Enum].IsDefined(GetType(ObjectRule), member))
				' The Description attribute is read by reflection. A member without one is not
				' checked against its label.
				Dim description = GetType(ObjectRule).GetField(member.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False).Cast(Of DescriptionAttribute).FirstOrDefault()
				If description IsNot Nothing Then Assert.Equal(description.Description, rule.Name)
			Next
			' The label "Default Layout on New" maps back to DefaultLayoutOnNew.
			Assert.Equal(ObjectRule.DefaultLayoutOnNew, CType(list.Single(Function(r) r.Name = "Default Layout on New").Value, ObjectRule))
		End Sub

	End Class
End Namespace
