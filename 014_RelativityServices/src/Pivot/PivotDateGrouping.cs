namespace Relativity.Services.Pivot
{
	/// <summary>
	/// allows for easier testing and improves human readability
	/// separated this enum from the service class for an easier maintenance at scale
	/// </summary>
	public enum PivotDateGrouping
	{
		/// <summary>
		/// The members take values 0 to 5 in declaration order, so new groupings go at the end.
		/// </summary>
		Date,
		Month,
		Year,
		YearMonth,
		Week,
		TwoWeeks,
	}
}
