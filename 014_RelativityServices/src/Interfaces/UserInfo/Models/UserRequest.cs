using System;
using System.Runtime.Serialization;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// New model for request of User operations.
	/// </summary>
	[DataContract]
	public class UserRequest
	{
		/// <summary>
		/// Gets or sets a value indicating whether AllowSettingChange.
		/// </summary>
		[DataMember]
		public bool AllowSettingsChange { get; set; }

		/// <summary>
		/// Gets or sets the parent client Securable ObjectIdentifier.
		/// </summary>
		[DataMember]
		public Securable<ObjectIdentifier> Client { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether FilterBarDefaultView.
		/// </summary>
		[DataMember]
		public bool DefaultFilterVisibility { get; set; }

		/// <summary>
		/// Gets or sets the documentation viewer properties.
		/// </summary>
		[DataMember]
		public DocumentViewerProperties DocumentViewerProperties { get; set; }

		/// <summary>
		/// Gets or sets the disable on date.
		/// </summary>
		[DataMember]
		public DateTime? DisableOnDate { get; set; }

		/// <summary>
		/// Gets or sets the email address.
		/// </summary>
		[DataMember]
		public string EmailAddress { get; set; }

		/// <summary>
		/// Gets or sets the default email notifications.
		/// </summary>
		[DataMember]
		public EmailPreference EmailPreference { get; set; }

		/// <summary>
		/// Gets or sets the first name.
		/// </summary>
		[DataMember]
		public string FirstName { get; set; }

		/// <summary>
		/// Gets or sets the ItemListPageLength (Row display count).
		/// </summary>
		[DataMember]
		public int ItemListPageLength { get; set; }

		/// <summary>
		/// Gets or sets the keywords.
		/// </summary>
		[DataMember]
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets the last name.
		/// </summary>
		[DataMember]
		public string LastName { get; set; }

		/// <summary>
		/// Gets or sets the notes.
		/// </summary>
		[DataMember]
		public string Notes { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether RelativityAccess.
		/// </summary>
		[DataMember]
		public bool RelativityAccess { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether IsDefaultSearchPublic.
		/// </summary>
		[DataMember]
		public bool SavedSearchDefaultsToPublic { get; set; }

		/// <summary>
		/// Gets or sets TrustedIPs.
		/// </summary>
		[DataMember]
		public string TrustedIPs { get; set; }

		/// <summary>
		/// Gets or sets the type ObjectIdentifier.
		/// </summary>
		[DataMember]
		public ObjectIdentifier Type { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="UserRequest"/> class.
		/// </summary>
		public UserRequest()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UserRequest"/> class.
		/// </summary>
		/// <param name="userResponse">userResponse.</param>
		public UserRequest(UserResponse userResponse)
		{
			// No null check: userResponse and its Client must be non-null, and an unsecured Client
			// must have a Value. Only the ArtifactID is carried over; a secured Client becomes a
			// Secured marker with no value.
			this.Client = userResponse.Client.Secured ? new Securable<ObjectIdentifier>() { Secured = true } : new Securable<ObjectIdentifier>(new ObjectIdentifier { ArtifactID = userResponse.Client.Value.ArtifactID });
			// Always a fresh instance, so the request never shares viewer settings with the
			// response. It stays at its defaults when the response has none.
			this.DocumentViewerProperties = new DocumentViewerProperties();
			if (userResponse.DocumentViewerProperties != null)
			{
				this.DocumentViewerProperties.AllowDocumentViewerChange = userResponse.DocumentViewerProperties.AllowDocumentViewerChange;
				this.DocumentViewerProperties.AllowKeyboardShortcuts = userResponse.DocumentViewerProperties.AllowKeyboardShortcuts;
				this.DocumentViewerProperties.AllowDocumentSkipPreferenceChange = userResponse.DocumentViewerProperties.AllowDocumentSkipPreferenceChange;
				this.DocumentViewerProperties.DefaultSelectedFileType = userResponse.DocumentViewerProperties.DefaultSelectedFileType;
				this.DocumentViewerProperties.DocumentViewer = userResponse.DocumentViewerProperties.DocumentViewer;
				this.DocumentViewerProperties.SkipDefaultPreference = userResponse.DocumentViewerProperties.SkipDefaultPreference;
			}

			this.AllowSettingsChange = userResponse.AllowSettingsChange;
			this.DefaultFilterVisibility = userResponse.DefaultFilterVisibility;
			this.DisableOnDate = userResponse.DisableOnDate;
			this.EmailAddress = userResponse.EmailAddress;
			this.EmailPreference = userResponse.EmailPreference;
			this.FirstName = userResponse.FirstName;
			this.ItemListPageLength = userResponse.ItemListPageLength;
			this.Keywords = userResponse.Keywords;
			this.LastName = userResponse.LastName;
			this.Notes = userResponse.Notes;
			this.RelativityAccess = userResponse.RelativityAccess;
			this.SavedSearchDefaultsToPublic = userResponse.SavedSearchDefaultsToPublic;
			this.TrustedIPs = userResponse.TrustedIPs;
			// Type must be present on the response; it is passed to the ObjectIdentifier
			// constructor as-is.
			this.Type = new ObjectIdentifier(userResponse.Type);
		}

		/// <summary>
		/// This casts the User response object to User request.
		/// </summary>
		/// <param name="response">The user response used to cast.</param>
		public static implicit operator UserRequest(UserResponse response)
		{
			// Lets a UserResponse be used where a UserRequest is expected. It fails the same way
			// as the constructor on a null response.
			return new UserRequest(response);
		}
	}
}
