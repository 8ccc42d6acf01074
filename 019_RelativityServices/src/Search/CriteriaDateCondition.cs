/*
 * Describes a date-field condition whose Value holds either a raw object or a DateTimeRange,
 * alongside a date operator and an optional Month. Each constructor implicitly runs the base
 * constructor first, which creates an empty FieldIdentifier, and then overwrites it with the given
 * field.
 */
namespace Relativity.Services.Search
{
    using System.Diagnostics.CodeAnalysis;

    /// <exclude/>
	#region CriteriaDateCondition
	public class CriteriaDateCondition : CriteriaConditionBase
	{
		/// <exclude/>
		public CriteriaDateCondition()
		{
		}

        /// <exclude/>
        public CriteriaDateCondition(Relativity.Services.Field.FieldRef fieldIdentifier, CriteriaDateConditionEnum op, object value)
		{
			FieldIdentifier = fieldIdentifier;
			Value = value;
			Operator = op;
		}

        /// <exclude/>
        public CriteriaDateCondition(Relativity.Services.Field.FieldRef fieldIdentifier, CriteriaDateConditionEnum op, DateTimeRange dateTimeRange)
		{
			FieldIdentifier = fieldIdentifier;
			Operator = op;
            Value = dateTimeRange;
		}

        /// <exclude/>
        public CriteriaDateCondition(Relativity.Services.Field.FieldRef fieldIdentifier, CriteriaDateConditionEnum op, DateTimeRange dateTimeRange, Month month = Month.NotSet)
        {
            // A three-argument call with a DateTimeRange binds to the overload above, because C#
            // prefers the candidate that needs no default filled in. This overload is reached only
            // when a Month is passed explicitly.
            FieldIdentifier = fieldIdentifier;
            Operator = op;
            Value = dateTimeRange;
            Month = month;
        }

        /// <exclude/>
        public CriteriaDateCondition(Relativity.Services.Field.FieldRef fieldIdentifier, CriteriaDateConditionEnum op)
		{
			FieldIdentifier = fieldIdentifier;
			Operator = op;
		}

        /// <exclude/>
        public CriteriaDateConditionEnum Operator { get; set; }

        /// <summary>
        /// Only the four-argument constructor assigns Month, and the others leave its default.
        /// </summary>
        public Month Month {get; set;}

        /// <summary>
        /// Overriding with an auto-property gives this class its own storage. Reads through a
        /// CriteriaConditionBase reference still reach it because the property is virtual.
        /// </summary>
        public override object Value { get; set; }
	}
	#endregion CriteriaDateCondition
}
