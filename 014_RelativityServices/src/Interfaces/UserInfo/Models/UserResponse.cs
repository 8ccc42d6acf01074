using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// Model for response of User operations.
	/// </summary>
	[DataContract]
	public class UserResponse : ObjectIdentifier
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
		public Securable<DisplayableObjectIdentifier> Client { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether FilterBarDefaultView.
		/// </summary>
		[DataMember]
		public bool DefaultFilterVisibility { get; set; }

		/// <summary>
		/// Gets or sets the disable on date.
		/// </summary>
		[DataMember]
		public DateTime? DisableOnDate { get; set; }

		/// <summary>
		/// Gets or sets the documentation viewer properties.
		/// </summary>
		[DataMember]
		public DocumentViewerProperties DocumentViewerProperties { get; set; }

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
		/// Gets or sets the last name.
		/// </summary>
		[DataMember]
		public string LastName { get; set; }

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
		public DisplayableObjectIdentifier Type { get; set; }

		/// <summary>
		/// Gets or sets the keywords.
		/// </summary>
		[DataMember]
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets the notes.
		/// </summary>
		[DataMember]
		public string Notes { get; set; }

		/// <summary>
		/// Get or sets the CretedOn date time.
		/// </summary>
		[DataMember]
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Get or sets the CreatedBy DisplayableObjectIdentifier.
		/// </summary>
		[DataMember]
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Get or sets the LastModifiedBy DisplayableObjectIdentifier.
		/// </summary>
		[DataMember]
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Get or sets the LastModifiedOn date time.
		/// </summary>
		[DataMember]
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Get or sets the Meta.
		/// </summary>
		[DataMember]
		public Meta Meta { get; set; }

		/// <summary>
		/// Get or sets the Actions.
		/// </summary>
		[DataMember]
		public List<Shared.Models.Action> Actions { get; set; }

		/// <summary>
		/// Gets or sets the last login date.
		/// </summary>
		public DateTime? LastLoginDate { get; set; }
    }
}
