/*
 * Pairs the active dashboard with the dashboards offered in a dropdown. Both start null.
 */
using System.Collections.Generic;
using Relativity.Services.DataContracts.DTOs.ItemListView;

namespace Relativity.Services.ItemListView
{
	public class DashboardResultSet
	{
		public Dashboard ActiveDashboard { get; set; }
		public List<DashboardDataForDropdown> Dashboards { get; set; }
	}
}
