/*
 * Defines field conditions for searches: a base type holds the field, a value and a negation flag,
 * and CriteriaCondition adds an operator. The base constructor creates an empty FieldIdentifier.
 * The CriteriaCondition constructors that take a field replace it, and the two-argument one leaves
 * Value null.
 */
namespace Relativity.Services.Search
{
    using System.Diagnostics.CodeAnalysis;

    /// <exclude/>
    public class CriteriaConditionBase
	{
		public CriteriaConditionBase()
		{			
			FieldIdentifier = new Relativity.Services.Field.FieldRef();
		}

        /// <exclude/>
        public Relativity.Services.Field.FieldRef FieldIdentifier { get; set; }

		/// <summary>
		/// Typed as object so any kind of operand fits. It is virtual, and CriteriaDateCondition
		/// overrides it.
		/// </summary>
		public virtual object Value { get; set; }
		public bool NotOperator { get; set; }

        /// <exclude/>
        internal string Identifier { get; set; }
	}
    /// <exclude/>
	#region NumericalCriteriaCondition

	public class CriteriaCondition : CriteriaConditionBase
	{
		/// <exclude/>
		public CriteriaCondition()
		{
		}
		
		/// <exclude/>
		public CriteriaCondition(Relativity.Services.Field.FieldRef fieldIdentifier, CriteriaConditionEnum op, object value)
		{
			FieldIdentifier = fieldIdentifier;
			Value = value;
			Operator = op;
		}

        /// <summary>
        /// Value stays null after this overload.
        /// </summary>
        public CriteriaCondition(Relativity.Services.Field.FieldRef fieldIdentifier, CriteriaConditionEnum op)
		{
			FieldIdentifier = fieldIdentifier;
			Operator = op;
		}

		public CriteriaConditionEnum Operator { get; set; }
	}
	#endregion NumericalCriteriaCondition
}
