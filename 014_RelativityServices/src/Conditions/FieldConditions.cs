namespace Relativity.Services
{
	using System;
	using System.Collections.Generic;

	// The typed field conditions and their operators. ConditionExtensions writes an operator by
	// its name, so the names follow the ones it maps.

	public enum NumericConditionEnum
	{
		EqualTo,
		GreaterThan,
		GreaterThanEqualTo,
		LessThan,
		LessThanEqualTo,
		In,
		IsSet
	}

	public enum BooleanConditionEnum
	{
		EqualTo,
		IsSet
	}

	public enum MonthOfConditionEnum
	{
		In,
		IsSet
	}

	public enum TextConditionEnum
	{
		EqualTo,
		Contains,
		StartsWith,
		EndsWith,
		Like,
		GreaterThan,
		LessThan,
		In,
		IsSet
	}

	public enum DateTimeConditionEnum
	{
		EqualTo,
		GreaterThan,
		IsGreaterThanOrEqualTo,
		LessThan,
		IsLessThanOrEqualTo,
		Between,
		IsSet
	}

	public enum ObjectConditionEnum
	{
		EqualTo,
		In,
		IsSet
	}

	public enum ObjectsConditionEnum
	{
		Contains,
		Intersects,
		EqualTo,
		IsSet
	}

	public enum SingleChoiceConditionEnum
	{
		Is,
		IsSet
	}

	public enum MultiChoiceConditionEnum
	{
		Contains,
		Intersects,
		IsSet
	}

	public enum UserConditionEnum
	{
		EqualTo,
		Like,
		StartsWith,
		EndsWith,
		IsSet
	}

	public class DecimalCondition : FieldCondition
	{
		public NumericConditionEnum Operator { get; set; }

		public List<decimal> Value { get; set; }
	}

	public class WholeNumberCondition : FieldCondition
	{
		public NumericConditionEnum Operator { get; set; }

		public List<int> Value { get; set; }
	}

	public class BooleanCondition : FieldCondition
	{
		public BooleanConditionEnum Operator { get; set; }

		public bool? Value { get; set; }
	}

	public class MonthOfCondition : FieldCondition
	{
		public MonthOfConditionEnum Operator { get; set; }
	}

	public class TextCondition : FieldCondition
	{
		public TextConditionEnum Operator { get; set; }

		/// <summary>
		/// For In, the values separated by commas.
		/// </summary>
		public string Value { get; set; }
	}

	public class DateTimeCondition : FieldCondition
	{
		public DateTimeCondition()
		{
		}

		public DateTimeCondition(string field, DateTimeConditionEnum op, DateTime value)
		{
			this.Field = field;
			this.Operator = op;
			this.Value = new List<DateTime> { value };
		}

		public DateTimeConditionEnum Operator { get; set; }

		/// <summary>
		/// One date, or two for Between.
		/// </summary>
		public List<DateTime> Value { get; set; }
	}

	public class ObjectCondition : FieldCondition
	{
		public ObjectConditionEnum Operator { get; set; }

		public List<int> Value { get; set; }
	}

	public class ObjectsCondition : FieldCondition
	{
		public ObjectsConditionEnum Operator { get; set; }

		public List<int> Value { get; set; }
	}

	/// <summary>
	/// Value holds the choices as a List of int (artifact IDs), of Guid or of string (names).
	/// </summary>
	public class SingleChoiceCondition : FieldCondition
	{
		public SingleChoiceConditionEnum Operator { get; set; }

		public object Value { get; set; }
	}

	/// <summary>
	/// Value holds the choices as a List of int (artifact IDs), of Guid or of string (names).
	/// </summary>
	public class MultiChoiceCondition : FieldCondition
	{
		public MultiChoiceConditionEnum Operator { get; set; }

		public object Value { get; set; }
	}

	public class UserCondition : FieldCondition
	{
		public UserConditionEnum Operator { get; set; }

		public string Value { get; set; }
	}
}
