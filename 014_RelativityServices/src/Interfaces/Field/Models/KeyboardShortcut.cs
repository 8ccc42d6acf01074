namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Keyboard shortcut entry described entirely by strings; no format for Shortcut, Action,
	/// ViewerMode or Category is enforced here.
	/// </summary>
	public class KeyboardShortcut
	{
		/// <summary>
		/// Gets or Sets value for Keyboard Shortcuts.
		/// </summary>
		public string Shortcut { get; set; }

		/// <summary>
		/// Gets or Sets value for Keyboard Action.
		/// </summary>
		public string Action { get; set; }

		/// <summary>
		/// Gets or Sets value for Keyboard ViewerMode.
		/// </summary>
		public string ViewerMode { get; set; }

		/// <summary>
		/// Gets or Sets value for Keyboard Category.
		/// </summary>
		public string Category { get; set; }
	}
}
