/*
 * Query for mappable fields in one workspace: OffSet and Count pick the page, with optional filter
 * and sort.
 */
namespace Relativity.Services.FieldMapping
{
	public class FieldMappingRequest
	{
		public int WorkspaceId { get; set; }

		public int OffSet { get; set; }

		public int Count { get; set; }

		public FieldFilter Filter { get; set; }

		public FieldSortingOption SortingOption { get; set; }
	}
}
