using System.Collections.Generic;

namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// Manages the response information for User Settings operations.
	/// </summary>
	public class UserSettingResponse
    {
		/// <summary>
		/// Gets or sets a value indicating whether FilterBarDefaultView.
		/// </summary>
		public bool DefaultFilterVisibility { get; set; }

		/// <summary>
		/// Gets or sets the default viewer.
		/// </summary>
		public DocumentViewerFileType DefaultSelectedFileType { get; set; }

		/// <summary>
		/// Gets or sets the email address.
		/// </summary>
		public string EmailAddress { get; set; }

		/// <summary>
		/// Gets or sets the default email notifications.
		/// </summary>
		public EmailPreference EmailPreference { get; set; }

		/// <summary>
		/// Gets or sets the first name.
		/// </summary>
		public string FirstName { get; set; }

		/// <summary>
		/// Gets or sets the ItemListPageLength (Row display count).
		/// </summary>
		public int ItemListPageLength { get; set; }

		/// <summary>
		/// Gets or sets the last name.
		/// </summary>
		public string LastName { get; set; }

		/// <summary>
		/// Gets or sets the Meta.
		/// </summary>
		public Shared.Models.Meta Meta { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether IsDefaultSearchPublic.
		/// </summary>
		public bool SavedSearchDefaultsToPublic { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether SkipDefaultPreference.
		/// </summary>
		public bool SkipDefaultPreference { get; set; }

		/// <summary>
		/// Gets or sets the Actions.
		/// </summary>
		public List<Shared.Models.Action> Actions { get; set; }
	}
}
