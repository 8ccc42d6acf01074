Imports System.Text.RegularExpressions
Imports Relativity
Imports Relativity.Query

' Usage: RelativityExample.exe "<query hints>" <date or date token> <Field><op><value> [and|or <Field><op><value>]...
'   op: = equal, > greater than, < less than, ~ contains. A whole-number value makes an Integer field.
Module Program
	''' <summary>
	''' Returns 0 after printing the query and the date range. Returns 1 through Usage for too few
	''' arguments, a condition that does not match, or a date that cannot be read or given a range.
	''' args(0) holds the hints, args(1) the date, and each later argument is a condition or a
	''' joining word.
	''' </summary>
	Function Main(args As String()) As Integer
		If args.Length < 3 Then Return Usage("give the hints, a date and at least one condition")
		Dim query As New Relativity.Query.Query("Document", Relativity.Query.Query.QueryType.Full)
		Dim root As New Condition, op = BooleanOperator.And
		For Each arg In args.Skip(2)
			' An "and" or "or" sets the operator for the next condition only. The operator is
			' reset to And after each condition, so "A=1 or B=2 C=3" joins C with AND.
			If arg.ToLower() = "and" OrElse arg.ToLower() = "or" Then op = If(arg.ToLower() = "or", BooleanOperator.Or, BooleanOperator.And) : Continue For
			' The name is everything before the first of = < > ~. For example, "Title~a=b" gives
			' the name "Title", the operator "~" and the value "a=b". An empty name fails the
			' match.
			Dim m = Regex.Match(arg, "^([^=<>~]+)([=<>~])(.*)$")
			If Not m.Success Then Return Usage("not a condition: " & arg)
			' "10" is a whole number and makes an Integer field; "1.5" is not and makes a Varchar
			' field.
			Dim number As Integer, isNumber = Integer.TryParse(m.Groups(3).Value, number)
			Dim type = FieldTypeHelper.Parse(If(isNumber, "Integer", "Varchar"))
			Dim field As New ViewFieldInfo With {.DisplayName = m.Groups(1).Value, .AvfColumnName = SqlNameHelper.GetSqlFriendlyName(m.Groups(1).Value), .FieldType = type}
			Console.WriteLine("field '{0}': column {1}, type {2}, column based: {3}", field.DisplayName, field.AvfColumnName, FieldTypeHelper.GetText(type), FieldTypeHelper.IsColumnBasedFieldType(type))
			Dim c As New Condition
			Select Case m.Groups(2).Value
				Case "~" : GenericTextConditionBuilder.BuildLikeCondition(c, field, m.Groups(3).Value)
				' A value that is not a number compares as a string, with the same > or <
				' operator.
				Case ">" : If isNumber Then ComparableConditionBuilder(Of Integer).BuildGreaterThanCondition(c, field, number) Else ComparableConditionBuilder(Of String).BuildGreaterThanCondition(c, field, m.Groups(3).Value)
				Case "<" : If isNumber Then ComparableConditionBuilder(Of Integer).BuildLessThanCondition(c, field, number) Else ComparableConditionBuilder(Of String).BuildLessThanCondition(c, field, m.Groups(3).Value)
				' Only "=" reaches this branch, as the pattern allows no other operator.
				Case Else : If isNumber Then ComparableConditionBuilder(Of Integer).BuildEqualToCondition(c, field, number) Else ComparableConditionBuilder(Of String).BuildEqualToCondition(c, field, m.Groups(3).Value)
			End Select
			query.Columns.Add(field)
			root.Add(op, c)
			op = BooleanOperator.And
		Next
		query.Conditions.Add(root)
		query.Options = Options.Parse(args(0))

		' Everything printed below reads the clone, not the query just built.
		Dim copy = query.Clone()
		Console.WriteLine("query: {0} of {1} ({2} columns)", copy.Type, copy.ArtifactType.TableName, copy.Columns.Count)
		Console.WriteLine("where: " & Render(copy.Conditions(0)))
		Console.WriteLine("inverted: " & Render(Not copy.Conditions(0)))
		Dim hints = String.Join(", ", copy.CoalesceOptions().GetQueryHintString(0))
		' Prints "(none)" for an empty hint list or for a WaitFor of Nothing.
		Console.WriteLine("hints: {0}, wait for: {1}", If(hints = "", "(none)", "OPTION (" & hints & ")"), If(copy.CoalesceOptions().WaitFor?.ToString(), "(none)"))

		Dim day As DateTime, token As DateConstantOperand.DateToken, dateOperand As DateConstantOperand
		If DateTime.TryParse(args(1), day) Then
			' A value with no time of day passes True as the second argument; a value with one
			' passes False.
			dateOperand = New DateConstantOperand(day, day.TimeOfDay = TimeSpan.Zero)
		ElseIf [Enum].TryParse(args(1), True, token) Then
			dateOperand = New DateConstantOperand(token)
		Else
			Return Usage("not a date or date token: " & args(1))
		End If
		Dim range As DateTime()
		Try
			range = dateOperand.GetDateRange(False)
		Catch ex As ArgumentOutOfRangeException
			' Only the first line of the exception message is shown.
			Return Usage("no date range for " & args(1) & ": " & ex.Message.Split(ChrW(10))(0))
		End Try
		Console.WriteLine("date range of {0}: {1:yyyy-MM-dd HH:mm:ss.fff} to {2:yyyy-MM-dd HH:mm:ss.fff}", args(1), range(0), range(1))
		Return 0
	End Function

	''' <summary>
	''' A container prints its items in parentheses: conditions recursively, and anything else
	''' upper-cased, so an And operator prints "AND". A leaf prints its column, its operator and its
	''' operands, with text in quotes and a like operand followed by its like type.
	''' </summary>
	Function Render(c As Condition) As String
		Dim text As String
		If c.Type = Condition.ConditionType.ContainerExpression Then
			text = "(" & String.Join(" ", c.Cast(Of Object)().Select(Function(t) If(TypeOf t Is Condition, Render(DirectCast(t, Condition)), t.ToString().ToUpper()))) & ")"
		Else
			text = c.PrimaryOperand.AvfColumnName & " " & c.Operator.ToString() & " " & String.Join(", ", c.AdditionalOperands.Cast(Of Object)().Select(Function(o) If(TypeOf o Is TextLikeOperand, "'" & DirectCast(o, TextLikeOperand).Value & "' (" & DirectCast(o, TextLikeOperand).LikeType.ToString() & ")", If(TypeOf o Is String, "'" & o.ToString() & "'", o.ToString()))))
		End If
		Return If(c.Negate, "NOT " & text, text)
	End Function

	Function Usage(problem As String) As Integer
		Console.Error.WriteLine(problem)
		Console.Error.WriteLine("usage: RelativityExample.exe ""<query hints>"" <date or date token> <Field><op><value> [and|or <Field><op><value>]...  (op: = > < ~)")
		Return 1
	End Function
End Module
