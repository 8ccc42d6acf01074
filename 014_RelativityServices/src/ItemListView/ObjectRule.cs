/*
 * Carries one object rule as a type name and id, an action string and a parent object type id.
 */
namespace Relativity.Services.ItemListView
{
	public class ObjectRule
	{
		public string Type { get; set; }
		public int TypeId { get; set; }
		public string Action { get; set; }
		public int ParentObjectArtifactTypeId { get; set; }
	}
}
