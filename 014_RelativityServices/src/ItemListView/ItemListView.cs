/*
 * Describes one item list view: its name, artifact id, order, field ids, sort strings, display and
 * edit-permission flags, and its group-definition field.
 */
using Relativity.Services.Field;

namespace Relativity.Services.ItemListView
{
	public class ItemListView
	{
		public string Name { get; set; }
		public int ArtifactId { get; set; }
		public int Order { get; set; }
		public int[] FieldsIds { get; set; }
		public string[] Sorts { get; set; }
		public bool RenderLinks { get; set; }
		public bool HasConditions { get; set; }
		public bool HasPermissionToEdit { get; set; }
		public FieldRef GroupDefinitionField { get; set; }
	}
}
