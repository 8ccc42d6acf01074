/*
 * Wraps the query data with a success flag and a message.
 */
namespace Relativity.Services.ObjectQuery
{
	public class ObjectQueryResultSet
	{
		public bool Success { get; set; }
		public string Message { get; set; }
		public DataResult Data { get; set; }
	}
}
