/*
 * Base for dashboard widgets: integer position (Top, Left) and size.
 */
namespace Relativity.Services.PivotProfile
{
	public class DashboardWidget
	{
		public int Top { get; set; }

		public int Left { get; set; }

		public int Width { get; set; }

		public int Height { get; set; }
	}
}
