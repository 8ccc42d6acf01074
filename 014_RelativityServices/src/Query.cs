namespace Relativity.Services
{
	using System.Collections.Generic;

	/// <summary>
	/// Query of the older managers: a condition string (see ConditionExtensions.ToQueryString),
	/// sorts and the optional relational field, sample, search provider and row condition.
	/// </summary>
	public class Query
	{
		public string Condition { get; set; }

		public List<Sort> Sorts { get; set; } = new List<Sort>();

		public Field.FieldRef RelationalField { get; set; } = new Field.FieldRef();

		public DataContracts.DTOs.Support.SampleParameters SampleParameters { get; set; }

		public Search.SearchProviderCondition SearchProviderCondition { get; set; }

		public string RowCondition { get; set; }

		public int? ExecutingSavedSearchId { get; set; }
	}
}
