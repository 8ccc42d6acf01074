/*
 * Describes a SQL view of documents: name, schema, ID column and document count.
 */
namespace Relativity.Services.Review.DynamicReviewQueue
{
	public class DocumentSqlView
	{
		public string Name { get; set; }

		public string DocumentIdColumnName { get; set; }

		public string Schema { get; set; }

		public int DocumentCount { get; set; }
	}
}
