/*
 * Describes a view as it is applied: its field ids and sort strings, display flags, group field
 * name, query hint, optional dashboard id, and two separate condition counts.
 */
namespace Relativity.Services.ItemListView
{
	public class View
	{
		public string Name { get; set; }
		public int ArtifactId { get; set; }
		public int[] FieldsIds { get; set; }
		public string[] Sorts { get; set; }
		public bool RenderLinks { get; set; }
		public bool HasConditions { get; set; }
		public string GroupDefinitionFieldName { get; set; }
		public string QueryHint { get; set; }
		public int? DashboardArtifactId { get; set; }
		public int AllConditionCount { get; set; }
		public int SavedSearchConditionCount { get; set; }
	}
}
