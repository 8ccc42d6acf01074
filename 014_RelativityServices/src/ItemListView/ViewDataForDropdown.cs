/*
 * Names one view for a dropdown by name and artifact id, together with its permission set.
 */
using Relativity.Services.DataContracts.DTOs.ItemListView;

namespace Relativity.Services.ItemListView
{
	public class ViewDataForDropdown
	{
		public string Name { get; set; }
		public int ArtifactId { get; set; }
		public PermissionSetForObjectType Permissions { get; set; }
	}
}
