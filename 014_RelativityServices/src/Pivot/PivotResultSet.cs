/*
 * Returns pivot results as a DataTable with a total count, a query token, status and message
 * fields, and a two-dimensional string array mapping pivot ids to display values.
 */
using Relativity.Services.ObjectQuery;
using System.Data;

namespace Relativity.Services.Pivot
{
	public class PivotResultSet
	{
		public DataTable Results { get; set; }
		public int TotalCount { get; set; }
		public string QueryToken { get; set; }
		public bool Success { get; set; }
		public string Message { get; set; }
		public string MessageType { get; set; }
		public string[,] PivotIdToDisplayValueMap { get; set; }
	}
}
