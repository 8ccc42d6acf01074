namespace Relativity.Services.StaticObject
{
	using System.Collections.Generic;

	/// <summary>
	/// A query result wrapper for workspace upgrade queue items.
	/// </summary>
	public class WorkspaceUpgradeQueueQueryResultSet
	{
		/// <summary>
		/// The workspace upgrade queue items.
		/// </summary>
		public IEnumerable<WorkspaceUpgradeQueueItem> DataResults { get; set; }

		/// <summary>
		/// The number of data results.
		/// </summary>
		public int ResultCount { get; set; }

		/// <summary>
		/// The total result count.
		/// </summary>
		public int TotalResultCount { get; set; }

		/// <summary>
		/// The current start index.
		/// </summary>
		public int CurrentStartIndex { get; set; }
	}
}
