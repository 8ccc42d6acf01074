/*
 * Describes an object query: field names, a condition string, sorts, a relational field, a row
 * condition, an optional search provider condition and sampling, and the ids of the executing
 * saved search, view and active artifact. The nullable bools let an option stay unset rather than
 * false.
 */
namespace Relativity.Services.ObjectQuery
{
	public class Query
	{
		public string[] Fields { get; set; }
		public string Condition { get; set; }
		public string[] Sorts { get; set; }
		public string RelationalField { get; set; }
		public string RowCondition { get; set; }
		public SearchProviderCondition SearchProviderCondition { get; set; }
		public SampleParameters SampleParameters { get; set; }
		public bool? IncludeIdWindow { get; set; }
		public bool? TruncateTextFields { get; set; }
		public bool? ConvertNumberFieldValuesToString { get; set; }
		public bool? IsAdHocQuery { get; set; }
		public int? ExecutingSavedSearchId { get; set; }
		public int? ExecutingViewId { get; set; }
		public int? ActiveArtifactId { get; set; }
		public string RankSortOrder { get; set; }
		public string QueryHint { get; set; }
	}
}
