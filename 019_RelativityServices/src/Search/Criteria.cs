/*
 * A leaf in a CriteriaCollection tree: one condition, a boolean operator and a nullable permission
 * flag.
 */
namespace Relativity.Services.Search
{
	#region Criteria 
	public class Criteria : CriteriaBase
	{
		public CriteriaConditionBase Condition { get; set; }

		public BooleanOperatorEnum BooleanOperator { get; set; }

        public bool? HasPermission { get; set; }
	}
	#endregion Criteria
}
