namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;
	using System.Collections.Generic;
	using Relativity.Services.Interfaces.Shared.Models;

	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// This class is the result of retrieving a LibraryApplication.
	/// </summary>
	public class LibraryApplicationResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the version(major, minor, build, revision) of the application.
		/// </summary>
		public string Version { get; set; }

		/// <summary>
		/// Gets or sets the fileName.
		/// </summary>
		public string FileName { get; set; }

		/// <summary>
		/// Gets or sets the UserFriendlyURL.
		/// </summary>
		public string UserFriendlyURL { get; set; }

		/// <summary>
		/// Gets or sets the imported value from the requirements.
		/// </summary>
		public LibraryApplicationRequiredFlag Required { get; set; }

		/// <summary>
		/// Gets or sets the tree view location.
		/// </summary>
		public string TreeView { get; set; }

		/// <summary>
		/// Gets or sets the user that created the LibraryApplication.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets or sets the create date and time of the LibraryApplication.
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets or sets the user that last modified the LibraryApplication.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets or sets the date and time that the LibraryApplication was last modified on.
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the LicenseStatus indicator.
		/// </summary>
		public LicenseStatus License { get; set; }

		/// <summary>
		/// Gets or sets a list of actions to perform against this LibraryApplication.
		/// </summary>
		public List<Action> Actions { get; set; } = new List<Action>();
	}
}
