namespace Relativity.Services.StaticObject
{
	/// <summary>
	/// The single result object for a User Settings filter.
	/// </summary>
	public class UserSettingsResult
	{
		/// <summary>
		/// Integer representation of the users item list page length preference.
		/// </summary>
		public int ItemListPageLength { get; set; }

		/// <summary>
		/// Bool representation for whether or not to show a users filters preference.
		/// </summary>
		public bool ShowFilters { get; set; }
	}
}
