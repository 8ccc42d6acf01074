/*
 * Tests that each Relativity.Services condition type writes the expected query text, that
 * incomplete conditions raise ValidationException, and that decimals keep a point under a culture
 * that uses a comma. The theory data pairs each condition with its exact expected string.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Relativity.Services;
using Relativity.Services.Exceptions;
using Xunit;

namespace Backend.Tests.RelativityServices
{
	public class ConditionTests
	{
		/// <summary>
		/// The rows show these rules: a text In value "a,b" is split and each part quoted;
		/// ArtifactID stands in the field slot when Field is unset; a one-item list gives a plain
		/// comparison; Between becomes "&gt;= AND &lt;=" in parentheses; dates are written in UTC
		/// form with ".00Z"; composite and Not conditions nest in parentheses.
		/// </summary>
		public static TheoryData<Condition, string> Texts => new TheoryData<Condition, string>
		{
			{ new TextCondition { Field = "Title", Operator = TextConditionEnum.In, Value = "a,b" }, "'Title' IN ['a','b']" },
			{ new TextCondition { ArtifactID = 7, Operator = TextConditionEnum.IsSet }, "'7' IsSet" },
			{ new WholeNumberCondition { Field = "Pages", Operator = NumericConditionEnum.GreaterThanEqualTo, Value = new List<int> { 3 } }, "'Pages' >= 3" },
			{ new DecimalCondition { Field = "Amount", Operator = NumericConditionEnum.In, Value = new List<decimal> { 1.5m, 2m } }, "'Amount' IN [1.5,2]" },
			{ new BooleanCondition { Field = "Sent", Operator = BooleanConditionEnum.EqualTo, Value = false }, "'Sent' == False" },
			{ new MonthOfCondition { Field = "Date", Operator = MonthOfConditionEnum.IsSet }, "'Date' IsSet" },
			{ new DateTimeCondition("Date", DateTimeConditionEnum.LessThan, new DateTime(2020, 5, 6, 7, 8, 9)), "'Date' < 2020-05-06T07:08:09.00Z" },
			{ new DateTimeCondition { Field = "Date", Operator = DateTimeConditionEnum.Between, Value = new List<DateTime> { new DateTime(2020, 1, 1), new DateTime(2020, 2, 1) } },
				"('Date' >= 2020-01-01T00:00:00.00Z AND 'Date' <= 2020-02-01T00:00:00.00Z)" },
			{ new ObjectCondition { Field = "Owner", Operator = ObjectConditionEnum.In, Value = new List<int> { 1, 2 } }, "'Owner' IN OBJECT [1,2]" },
			{ new ObjectsCondition { Field = "Custodians", Operator = ObjectsConditionEnum.Intersects, Value = new List<int> { 4 } }, "'Custodians' INTERSECTS MULTIOBJECT [4]" },
			{ new SingleChoiceCondition { Field = "Status", Operator = SingleChoiceConditionEnum.Is, Value = new List<int> { 9 } }, "'Status' IN CHOICE [9]" },
			{ new MultiChoiceCondition { Field = "Tags", Operator = MultiChoiceConditionEnum.Contains, Value = new List<string> { "x", "y" } }, "'Tags' CONTAINS MULTICHOICE ['x','y']" },
			{ new UserCondition { Field = "Owner", Operator = UserConditionEnum.StartsWith, Value = "jo" }, "'Owner' LIKE USER 'jo%'" },
			{ new ViewCondition { ViewID = 12 }, "'ArtifactID' IN VIEW 12" },
			{ new CompositeCondition { Condition1 = new ViewCondition { ViewID = 1 }, Operator = CompositeConditionEnum.Or,
				Condition2 = new NotCondition { Condition1 = new UserCondition { Field = "U", Operator = UserConditionEnum.IsSet } } },
				"('ArtifactID' IN VIEW 1 OR NOT ('U' IsSet))" },
		};

		[Theory]
		[MemberData(nameof(Texts))]
		public void ToQueryString_WritesEachConditionType(Condition condition, string expected)
		{
			Assert.Equal(expected, condition.ToQueryString());
		}

		/// <summary>
		/// The rows are: a composite without Condition2, a Not without an inner condition, a view
		/// without an id, a text EqualTo without a value, a Between with one date, and a
		/// multi-object condition using EqualTo.
		/// </summary>
		public static TheoryData<Condition> Invalid => new TheoryData<Condition>
		{
			new CompositeCondition { Condition1 = new ViewCondition { ViewID = 1 } },
			new NotCondition(),
			new ViewCondition(),
			new TextCondition { Field = "T", Operator = TextConditionEnum.EqualTo },
			new DateTimeCondition { Field = "D", Operator = DateTimeConditionEnum.Between, Value = new List<DateTime> { DateTime.Now } },
			new ObjectsCondition { Field = "O", Operator = ObjectsConditionEnum.EqualTo, Value = new List<int> { 1 } },
		};

		[Theory]
		[MemberData(nameof(Invalid))]
		public void ToQueryString_RejectsIncompleteConditions(Condition condition)
		{
			Assert.Throws<ValidationException>(() => condition.ToQueryString());
		}

		[Fact]
		public void ToQueryString_WritesDecimalsWithAPointOnACommaCultureThread()
		{
			CultureInfo culture = CultureInfo.CurrentCulture;
			// de-DE uses a comma as its decimal separator, which would turn 1.5 into "1,5" if the
			// current culture were used.
			CultureInfo.CurrentCulture = new CultureInfo("de-DE");
			try
			{
				Assert.Equal("'Amount' IN [1.5,2]", new DecimalCondition { Field = "Amount", Operator = NumericConditionEnum.In, Value = new List<decimal> { 1.5m, 2m } }.ToQueryString());
				Assert.Equal("'Amount' > 0.25", new DecimalCondition { Field = "Amount", Operator = NumericConditionEnum.GreaterThan, Value = new List<decimal> { 0.25m } }.ToQueryString());
			}
			finally
			{
				// The culture is restored in finally so that later tests on this thread do not run
				// under de-DE.
				CultureInfo.CurrentCulture = culture;
			}
		}
	}
}
