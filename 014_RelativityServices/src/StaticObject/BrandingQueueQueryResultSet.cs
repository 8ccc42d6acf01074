namespace Relativity.Services.StaticObject
{
	using System.Collections.Generic;

	/// <summary>
	/// A query result wrapper for branding queue items.
	/// </summary>
	public class BrandingQueueQueryResultSet
	{
		/// <summary>
		/// The branding queue items.
		/// </summary>
		public IEnumerable<BrandingQueueItem> DataResults { get; set; }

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
