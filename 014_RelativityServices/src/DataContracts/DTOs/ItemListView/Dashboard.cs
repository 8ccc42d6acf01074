/*
 * Plain data holder for one dashboard: identifiers, display order, a stored data string and
 * permission flags.
 */
namespace Relativity.Services.DataContracts.DTOs.ItemListView
{
	public class Dashboard
	{
		public int ArtifactId { get; set; }

		public string Name { get; set; }

		public int Order { get; set; }

		public string DashboardData { get; set; }

		public PermissionSetForObjectType Permissions { get; set; }
	}
}
