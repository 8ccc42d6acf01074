/*
 * Describes a dashboard: its pivot and image widgets, header options, optional saved search and
 * view IDs, and the names shown with it. No member is initialised, so Pivots, Images and
 * HeaderSettings are null until set.
 */
namespace Relativity.Services.PivotProfile
{
	public class Dashboard
	{
		public string DashboardName { get; set; }

		public DashboardPivot[] Pivots { get; set; }

		public DashboardImage[] Images { get; set; }

		public bool AddFullDashboardSheet { get; set; }

		public HeaderSettings HeaderSettings { get; set; }

		public bool ShowChildSheets { get; set; }

		public int? SavedSearchId { get; set; }

		public int? ViewId { get; set; }

		public string WorkspaceName { get; set; }

		public string ViewName { get; set; }

		public string UserName { get; set; }

		public float CellRatio { get; set; }
	}
}
