/*
 * Turns a tree of Condition objects into a query-language string. ToQueryString hands the root to
 * RecurseConditionTree, which recurses through composite and NOT nodes, renders view conditions
 * itself, and sends leaf field conditions to BuildFieldCondition. BuildFieldCondition picks one
 * builder per concrete condition type. Each builder resolves the field identifier through
 * ParseFieldIdentifier, maps the operator to query syntax (mostly through ParseOperator), quotes
 * the identifier and formats the value. Missing required values raise ValidationException, and an
 * unrecognized condition type yields an empty string.
 */
namespace Relativity.Services
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using Relativity.Services.Exceptions;

	/// <summary>
	/// The condition extensions.
	/// </summary>
	public static class ConditionExtensions
	{
		/// <summary>
		/// Converts a <see cref="Condition"/> object into its string representation
		/// </summary>
		/// <param name="condition">
		/// The condition.
		/// </param>
		/// <returns>
		/// A string representation of the condition
		/// </returns>
		public static string ToQueryString(this Condition condition)
		{
			return RecurseConditionTree(condition);
		}

		/// <summary>
		/// Walks the tree depth first. A composite renders both children and joins them inside
		/// parentheses with the upper-cased operator name, so And over A and B gives "(A AND B)".
		/// The parentheses keep nested precedence explicit. A node of none of the listed types
		/// falls through and returns an empty string.
		/// </summary>
		private static string RecurseConditionTree(Condition cond)
		{
			string queryString = string.Empty;

			if (cond is FieldCondition)
			{
				queryString = BuildFieldCondition(cond);
			}
			else if (cond is CompositeCondition)
			{
                // A null child would match none of the type checks and render as an empty operand,
                // giving text like "( AND x)". Checking here reports the error at the composite
                // instead.
                if (((CompositeCondition)cond).Condition1 == null || ((CompositeCondition)cond).Condition2 == null)
                {
                    throw new ValidationException("Missing Condition1 or Condition2 in CompositeCondition.");
                }

                string con1 = RecurseConditionTree(((CompositeCondition)cond).Condition1);
				string con2 = RecurseConditionTree(((CompositeCondition)cond).Condition2);

				queryString = $"({con1} {((CompositeCondition)cond).Operator.ToString().ToUpper()} {con2})";
			}
			else if (cond is NotCondition)
			{
                if (((NotCondition)cond).Condition1 == null)
                {
                    throw new ValidationException("Missing Condition1 in NotCondition.");
                }

                string con1 = RecurseConditionTree(((NotCondition)cond).Condition1);
				// The child is always parenthesised, so NOT applies to the whole subexpression
				// even when that child is a composite.
				queryString = $"NOT ({con1})";
			}
			else if (cond is ViewCondition)
			{
				// Zero is the int default, so it is treated as an unset view.
				if (((ViewCondition)cond).ViewID == 0)
				{
					throw new ValidationException("Missing ViewID in ViewCondition.");
				}

				// Filters on membership in the view: ViewID 1234 gives "'ArtifactID' IN VIEW
				// 1234".
				queryString = $"'ArtifactID' IN VIEW {((ViewCondition)cond).ViewID}";
			}

			return queryString;
		}

		/// <summary>
		/// Dispatches on the runtime type of the leaf. A field condition of an unlisted type
		/// returns an empty string.
		/// </summary>
		private static string BuildFieldCondition(Condition fc)
		{
			string queryString = string.Empty;

			if (fc is DecimalCondition)
			{
				queryString = BuildDecimalCondition((DecimalCondition)fc);
			}
			else if (fc is WholeNumberCondition)
			{
				queryString = BuildWholeNumberCondition((WholeNumberCondition)fc);
			}
			else if (fc is MonthOfCondition)
			{
				queryString = BuildMonthOfConditionEnum((MonthOfCondition)fc);
			}
			else if (fc is BooleanCondition)
			{
				queryString = BuildBooleanCondition((BooleanCondition)fc);
			}
			else if (fc is TextCondition)
			{
				queryString = BuildTextCondition((TextCondition)fc);
			}
			else if (fc is DateTimeCondition)
			{
				queryString = BuildDateTimeCondition((DateTimeCondition)fc);
			}
			else if (fc is ObjectCondition)
			{
				queryString = BuildObjectCondition((ObjectCondition)fc);
			}
			else if (fc is ObjectsCondition)
			{
				queryString = BuildObjectsCondition((ObjectsCondition)fc);
			}
			else if (fc is SingleChoiceCondition)
			{
				queryString = BuildSingleChoiceCondition((SingleChoiceCondition)fc);
			}
			else if (fc is MultiChoiceCondition)
			{
				queryString = BuildMultiChoiceCondition((MultiChoiceCondition)fc);
			}
			else if (fc is UserCondition)
			{
				queryString = BuildUserCondition((UserCondition)fc);
			}

			return queryString;
		}

		/// <summary>
		/// IsSet renders with no value. In renders every element as a bracketed, comma-separated
		/// list. Any other operator uses only the first element. Invariant culture keeps "." as the
		/// decimal point under any locale: In over 1.5 and 2 on field Amount gives "'Amount' IN
		/// [1.5,2]". An empty list leaves nothing after the operator.
		/// </summary>
		private static string BuildDecimalCondition(DecimalCondition fc)
		{
			string queryString = string.Empty;
			string value = string.Empty;
			string identifier = ParseFieldIdentifier(fc);
			string paramOp = ParseOperator(fc.Operator.ToString());

			// The check compares against the mapped string "IsSet", so it has to run after
			// ParseOperator has produced paramOp.
			IsFieldValueNull(paramOp, fc.Value, identifier);

			if (fc.Operator == NumericConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {paramOp}";
			}
			else
			{
				if (fc.Operator == NumericConditionEnum.In)
				{
					value = $"[{string.Join(",", fc.Value.Select(v => v.ToString(CultureInfo.InvariantCulture)))}]";
				}
				else
				{
					value = fc.Value.Any() ? fc.Value[0].ToString(CultureInfo.InvariantCulture) : string.Empty;
				}

				queryString = $"'{identifier}' {paramOp} {value}";
			}

			return queryString;
		}

		/// <summary>
		/// Same shape as the decimal builder. Integers need no culture, so default formatting is
		/// used: In over 3 and 4 gives "[3,4]".
		/// </summary>
		private static string BuildWholeNumberCondition(WholeNumberCondition fc)
		{
			string queryString = string.Empty;
			string value = string.Empty;
			string identifier = ParseFieldIdentifier(fc);
			string paramOp = ParseOperator(fc.Operator.ToString());

			IsFieldValueNull(paramOp, fc.Value, identifier);

			if (fc.Operator == NumericConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {paramOp}";
			}
			else
			{
				if (fc.Operator == NumericConditionEnum.In)
				{
					value = $"[{string.Join(",", fc.Value)}]";
				}
				else
				{
					value = fc.Value.Any() ? $"{fc.Value[0]}" : string.Empty;
				}

				queryString = $"'{identifier}' {paramOp} {value}";
			}

			return queryString;
		}

		private static string BuildBooleanCondition(BooleanCondition fc)
		{
			string queryString = string.Empty;
			string identifier = ParseFieldIdentifier(fc);
			string op = ParseOperator(fc.Operator.ToString());

			if (fc.Operator == BooleanConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {op}";
			}
			else
			{
				// The bool formats as "True" or "False". With an operator that maps to "==", this
				// gives "'Reviewed' == True".
				queryString = $"'{identifier}' {op} {fc.Value}";
			}

			return queryString;
		}

		private static string BuildMonthOfConditionEnum(MonthOfCondition fc)
		{
			string queryString = string.Empty;
			string identifier = ParseFieldIdentifier(fc);
			string op = ParseOperator(fc.Operator.ToString());

			if (fc.Operator == MonthOfConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {op}";
			}
			else
			{
				throw new NotImplementedException();
			}

			return queryString;
		}

		/// <summary>
		/// Every non-IsSet value is single-quoted. For In, the value is one comma-separated string,
		/// split into separately quoted items. Whitespace is kept, so "a, b" becomes "['a',' b']".
		/// </summary>
		private static string BuildTextCondition(TextCondition fc)
		{
			string queryString = string.Empty;
			string value = string.Empty;
			string identifier = ParseFieldIdentifier(fc);
			string op = ParseOperator(fc.Operator.ToString());

			IsFieldValueNull(op, fc.Value, identifier);

			if (fc.Operator == TextConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {op}";
			}
			else
			{
				if (fc.Operator == TextConditionEnum.In)
				{
					var values = fc.Value.Split(',');
					value = $"['{string.Join("','", values)}']";
				}
				else
				{
					value = $"'{fc.Value}'";
				}

				queryString = $"'{identifier}' {op} {value}";
			}

			return queryString;
		}

		private static string BuildDateTimeCondition(DateTimeCondition fc)
		{
			string queryString = string.Empty;
			string value = string.Empty;
			string identifier = ParseFieldIdentifier(fc);

			// Despite its name, value holds the mapped operator here. The formatted date goes into
			// dt.
			value = ParseOperator(fc.Operator.ToString());

			IsFieldValueNull(value, fc.Value, identifier);

			if (fc.Operator == DateTimeConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {value}";
			}
			else if (fc.Operator == DateTimeConditionEnum.Between)
			{
				if (fc.Value.Count() != 2)
				{
					throw new ValidationException($"For Field '{identifier}' the Value must be a list or array of two DateTime objects to use 'Between'.");
				}

				queryString = RecurseConditionTree(new CompositeCondition
				{
					Condition1 = new DateTimeCondition(identifier, DateTimeConditionEnum.IsGreaterThanOrEqualTo, fc.Value[0]),
					Condition2 = new DateTimeCondition(identifier, DateTimeConditionEnum.IsLessThanOrEqualTo, fc.Value[1]),
					Operator = CompositeConditionEnum.And
				});
			}
			else
			{
				// GreaterThan, LessThan, EqualTo, IsGreaterThanOrEqualTo, IsLessThanOrEqualTo
				if (fc.Value.Count() != 1)
				{
					throw new ValidationException($"For Field '{identifier}' the Value must be a single DateTime object to use '{fc.Operator.ToString()}'.");
				}

				var dt = string.Empty;

				// Format using ISO8601
				dt = fc.Value[0].ToString("yyyy-MM-ddTHH:mm:ss.ffZ");

				queryString = $"'{identifier}' {value} {dt}";
			}

			return queryString;
		}

		/// <summary>
		/// This builder checks Value for null itself instead of calling IsFieldValueNull. In
		/// renders the whole list: field Custodian with In over 5 and 7 gives "'Custodian' IN
		/// OBJECT [5,7]". Other operators use the single element only when the list has exactly one
		/// item, and otherwise render nothing after OBJECT.
		/// </summary>
		private static string BuildObjectCondition(ObjectCondition fc)
		{
			string queryString = string.Empty;
			string artIDs = string.Empty;
			string identifier = ParseFieldIdentifier(fc);
			string op = ParseOperator(fc.Operator.ToString());

			if (fc.Operator == ObjectConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {op}";
			}
			else
			{
				if (fc.Value == null)
				{
					throw new ValidationException($"A Value must be set for the Condition for Field '{fc.Identifier}'");
				}

				if (fc.Operator == ObjectConditionEnum.In)
				{
					artIDs = $"[{string.Join(",", fc.Value)}]";
				}
				else if (fc.Value.Count == 1)
				{
					artIDs = $"{fc.Value[0]}";
				}

				queryString = $"'{identifier}' {op} OBJECT {artIDs}";
			}

			return queryString;
		}

		private static string BuildObjectsCondition(ObjectsCondition fc)
		{
			string queryString = string.Empty;
			string artIDs = string.Empty;
			string identifier = ParseFieldIdentifier(fc);

			string op;
			op = ParseOperator(fc.Operator.ToString());

			// The null check runs before the switch, so Contains and Intersects never join a null
			// list. IsSet is exempt because it renders no value.
			if (fc.Operator != ObjectsConditionEnum.IsSet && fc.Value == null)
			{
				throw new ValidationException($"A Value must be set for the Condition for Field '{fc.Identifier}'");
			}

			// Each case overwrites the ParseOperator result with its own keyword. Operators with
			// no case return an empty string.
			switch (fc.Operator)
			{
				case ObjectsConditionEnum.Contains:
					op = "CONTAINS";
					artIDs = $"[{string.Join(",", fc.Value)}]";
					queryString = $"'{identifier}' {op} MULTIOBJECT {artIDs}";
					break;

				case ObjectsConditionEnum.Intersects:
					op = "INTERSECTS";
					artIDs = $"[{string.Join(",", fc.Value)}]";
					queryString = $"'{identifier}' {op} MULTIOBJECT {artIDs}";
					break;

				case ObjectsConditionEnum.IsSet:
					op = "IsSet";
					queryString = $"'{identifier}' {op}";
					break;

				case ObjectsConditionEnum.EqualTo:
					throw new ValidationException("EqualTo is not supported for an ObjectsCondition");

				default:
					break;
			}

			return queryString;
		}

		/// <summary>
		/// Is becomes an IN test against a choice list, and IsSet renders without a value. Any
		/// other operator returns an empty string.
		/// </summary>
		private static string BuildSingleChoiceCondition(SingleChoiceCondition fc)
		{
			string queryString = string.Empty;
			string identifier = ParseFieldIdentifier(fc);

			string op = string.Empty;

			if (fc.Operator == SingleChoiceConditionEnum.Is)
			{
				op = "IN";
				string choiceValues = ParseChoiceValue(fc.Value);

				queryString = $"'{identifier}' {op} CHOICE {choiceValues}";
			}
			else if (fc.Operator == SingleChoiceConditionEnum.IsSet)
			{
				op = "IsSet";
				queryString = $"'{identifier}' {op}";
			}

			return queryString;
		}

		/// <summary>
		/// Contains and Intersects render the choice list after MULTICHOICE. Operators not in the
		/// switch return an empty string.
		/// </summary>
		private static string BuildMultiChoiceCondition(MultiChoiceCondition fc)
		{
			string queryString = string.Empty;
			string identifier = ParseFieldIdentifier(fc);

			string op = string.Empty;
			string choiceValues = string.Empty;

			switch (fc.Operator)
			{
				case MultiChoiceConditionEnum.Contains:
					op = "CONTAINS";
					choiceValues = ParseChoiceValue(fc.Value);

					queryString = $"'{identifier}' {op} MULTICHOICE {choiceValues}";
					break;

				case MultiChoiceConditionEnum.Intersects:
					op = "INTERSECTS";
					choiceValues = ParseChoiceValue(fc.Value);

					queryString = $"'{identifier}' {op} MULTICHOICE {choiceValues}";
					break;

				case MultiChoiceConditionEnum.IsSet:
					op = "IsSet";
					queryString = $"'{identifier}' {op}";
					break;
			}

			return queryString;
		}

		/// <summary>
		/// The operators are mapped here without ParseOperator. StartsWith and EndsWith become LIKE
		/// with a % wildcard on the matching side: StartsWith "Ann" on field Owner gives "'Owner'
		/// LIKE USER 'Ann%'".
		/// </summary>
		private static string BuildUserCondition(UserCondition fc)
		{
			string queryString = string.Empty;
			string identifier = ParseFieldIdentifier(fc);

			string op = string.Empty;
			string value = string.Empty;

			switch (fc.Operator)
			{
				case UserConditionEnum.EndsWith:
					value = $"'%{fc.Value}'";
					op = "LIKE";
					break;

				case UserConditionEnum.StartsWith:
					value = $"'{fc.Value}%'";
					op = "LIKE";
					break;

				case UserConditionEnum.Like:
					value = $"'{fc.Value}'";
					op = "LIKE";
					break;

				case UserConditionEnum.EqualTo:
					value = $"'{fc.Value}'";
					op = "==";
					break;

				case UserConditionEnum.IsSet:
					op = "IsSet";
					break;
			}

			if (fc.Operator == UserConditionEnum.IsSet)
			{
				queryString = $"'{identifier}' {op}";
			}
			else
			{
				queryString = $"'{identifier}' {op} USER {value}";
			}

			return queryString;
		}

		/// <summary>
		/// The identifier is taken in order of precedence: a non-blank Field name, then ArtifactID,
		/// then Guid. If none is set, it stays empty and renders as "''".
		/// </summary>
		private static string ParseFieldIdentifier(FieldCondition condition)
		{
			string identifier = string.Empty;

			if (!string.IsNullOrWhiteSpace(condition.Field))
			{
				identifier = condition.Field;
			}
			else if (condition.ArtifactID != null)
			{
				identifier = condition.ArtifactID.Value.ToString();
			}
			else if (condition.Guid != null)
			{
				identifier = condition.Guid.ToString();
			}

			return identifier;
		}

		/// <summary>
		/// Works on enum member names as strings, so one table serves every condition enum, and
		/// alternate spellings share an entry: "GreaterThan" and "IsGreaterThan" both give "&gt;".
		/// Unknown names return an empty string. "IsSet" passes through unchanged, which
		/// IsFieldValueNull depends on.
		/// </summary>
		private static string ParseOperator(string op)
		{
			var operatorValue = string.Empty;

			switch (op)
			{
				case "Contains":
					operatorValue = "CONTAINS";
					break;

				case "EqualTo":
					operatorValue = "==";
					break;

				case "GreaterThan":
				case "IsGreaterThan":
					operatorValue = ">";
					break;

				case "GreaterThanEqualTo":
				case "IsGreaterThanOrEqualTo":
					operatorValue = ">=";
					break;

				case "In":
				case "AnyOfThese":
					operatorValue = "IN";
					break;

				case "IsSet":
					operatorValue = "IsSet";
					break;

				case "IsLessThan":
				case "LessThan":
					operatorValue = "<";
					break;

				case "IsLessThanOrEqualTo":
				case "LessThanEqualTo":
					operatorValue = "<=";
					break;

				case "Like":
					operatorValue = "LIKE";
					break;

				case "StartsWith":
					operatorValue = "STARTSWITH";
					break;

				case "EndsWith":
					operatorValue = "ENDSWITH";
					break;

				default:
					break;
			}

			return operatorValue;
		}

		/// <summary>
		/// Integer and Guid lists render unquoted, for example "[3,4]". Any other non-null value is
		/// cast to IList&lt;string&gt; and each item is quoted: "A" and "B" give "['A','B']". A
		/// value of another type makes that cast throw InvalidCastException. Null renders as
		/// "['']".
		/// </summary>
		private static string ParseChoiceValue(object value)
		{
			string choiceValues = string.Empty;

			if (value is List<int>)
			{
				choiceValues = $"[{string.Join(",", (List<int>)value)}]";
			}
			else if (value is List<Guid>)
			{
				choiceValues = $"[{string.Join(",", (List<Guid>)value)}]";
			}
			else
			{
				List<string> values = value != null ? ((IList<string>)value).ToList() : new List<string>() { string.Empty };
				choiceValues = $"['{string.Join("','", values)}']";
			}

			return choiceValues;
		}

		/// <summary>
		/// Only null is rejected. An empty list passes, and IsSet conditions skip the check because
		/// they carry no value.
		/// </summary>
		private static void IsFieldValueNull(string op, object value, string fieldIdentifier)
		{
			if (op != "IsSet")
			{
				if (value == null)
				{
					throw new ValidationException($"A Value must be set for the Condition for Field '{fieldIdentifier}'");
				}
			}
		}
	}
}
