/*
 * Pairs the field to sort on with the sort direction.
 */
namespace Relativity.Services.FieldMapping
{
	public class FieldSortingOption
	{
		public FieldName FieldName { get; set; }
		public SortingDirection SortingDirection { get; set; }
	}
}
