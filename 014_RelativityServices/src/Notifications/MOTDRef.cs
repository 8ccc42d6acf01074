/*
 * Carries a message with flags for whether it is enabled and whether it may be dismissed.
 */
namespace Relativity.Services.Notifications
{
	public class MOTDRef
	{
		public string Message { get; set; }
		public bool Enabled { get; set; }
		public bool AllowDismiss { get; set; }
	}
}
