/*
 * Pivot widget: an optional PivotProfileID and the pivot settings.
 */
namespace Relativity.Services.PivotProfile
{
	public class DashboardPivot : DashboardWidget
	{
		public int? PivotProfileID { get; set; }

		public PivotBase PivotSettings { get; set; }
	}
}
