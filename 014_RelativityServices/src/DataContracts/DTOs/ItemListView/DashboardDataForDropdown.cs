/*
 * Lighter dashboard record carrying identity, order and permissions but no dashboard data string.
 */
using System.Collections.Generic;

namespace Relativity.Services.DataContracts.DTOs.ItemListView
{
	public class DashboardDataForDropdown
	{
		public DashboardDataForDropdown()
		{
			// Starts empty rather than null, so callers can add application names without a null
			// check.
			AssociatedLockedApplications = new List<string>();
		}

		public int ArtifactId { get; set; }

		public string Name { get; set; }

		public int Order { get; set; }

		public PermissionSetForObjectType Permissions { get; set; }

		public List<string> AssociatedLockedApplications { get; set; }
	}
}
