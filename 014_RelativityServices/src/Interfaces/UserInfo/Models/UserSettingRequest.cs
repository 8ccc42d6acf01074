namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// Manages the request information for User Settings operations.
	/// </summary>
	public class UserSettingRequest
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="UserSettingRequest"/> class.
		/// </summary>
		public UserSettingRequest()
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="UserSettingRequest"/> class.
		/// </summary>
		/// <param name="userSettingResponse">userResponse.</param>
		public UserSettingRequest(UserSettingResponse userSettingResponse)
        {
			// No null check: userSettingResponse must be non-null. Meta and Actions exist only on
			// the response and are not carried into the request.
			this.DefaultFilterVisibility = userSettingResponse.DefaultFilterVisibility;
			this.DefaultSelectedFileType = userSettingResponse.DefaultSelectedFileType;
			this.EmailAddress = userSettingResponse.EmailAddress;
			this.FirstName = userSettingResponse.FirstName;
			this.LastName = userSettingResponse.LastName;
			this.ItemListPageLength = userSettingResponse.ItemListPageLength;
			this.SavedSearchDefaultsToPublic = userSettingResponse.SavedSearchDefaultsToPublic;
			this.SkipDefaultPreference = userSettingResponse.SkipDefaultPreference;
			this.EmailPreference = userSettingResponse.EmailPreference;
        }

		/// <summary>
		/// This casts the User Setting response object to User Setting request.
		/// </summary>
		/// <param name="response">The user setting response used to cast.</param>
		public static implicit operator UserSettingRequest(UserSettingResponse response)
        {
            // Enables passing a UserSettingResponse directly as a request. A null response throws
            // when the constructor reads it.
            return new UserSettingRequest(response);
        }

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
		/// Gets or sets a value indicating whether IsDefaultSearchPublic.
		/// </summary>
		public bool SavedSearchDefaultsToPublic { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether SkipDefaultPreference.
		/// </summary>
		public bool SkipDefaultPreference { get; set; }
    }
}
