/*
 * Flags choosing which items appear in a dashboard header; each is false until set.
 */
namespace Relativity.Services.PivotProfile
{
	public class HeaderSettings
	{
		public bool IncludeWorkspace { get; set; }

		public bool IncludeView { get; set; }

		public bool IncludeDashboard { get; set; }

		public bool IncludeUser { get; set; }

		public bool IncludeLogo { get; set; }

		public bool IncludeDateAndTime { get; set; }
	}
}
