namespace Relativity.Services.StaticObject
{
	using System.Collections.Generic;

	/// <summary>
	/// The root object for a Startup Info request.
	/// </summary>
	public class StartupInfoResultSet
	{
		/// <summary>
		/// The set of user settings for a given request.
		/// </summary>
		public UserSettingsResult UserSettings { get; set; }

		/// <summary>
		/// The set of permissions for a given request.
		/// </summary>
		public PermissionResultSet Permissions { get; set; }

		/// <summary>
		/// The set of user preferences for a given request.
		/// </summary>
		public object UserPreferences { get; set; }

		/// <summary>
		/// A collection of the column widths for all requested fields.
		/// </summary>
		public Dictionary<string, int> ViewFieldWidthCollection { get; set; }

		/// <summary>
		/// A collection of toggles and their status per a given request.
		/// </summary>
		public Dictionary<string, bool> Toggles { get; set; }
	}
}
