namespace Relativity.Services
{
	using System.Collections.Generic;

	/// <summary>
	/// One page of the results of a Query; QueryToken fetches the next pages (QuerySubsetAsync).
	/// </summary>
	public class QueryResultSet<T>
	{
		public bool Success { get; set; }

		public string Message { get; set; }

		public int TotalCount { get; set; }

		public string QueryToken { get; set; }

		public List<T> Results { get; set; } = new List<T>();
	}
}
