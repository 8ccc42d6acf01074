namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;

	/// <summary>
	/// Represents information gathered from an application's rap file.
	/// </summary>
	public class PackageDetailsResponse
	{
		/// <summary>
		/// Gets or sets the object name property from the requirements.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the identifier of the package from the ApplicationXMLFile.
		/// </summary>
		public Guid PackageGUID { get; set; }

		/// <summary>
		/// Gets or sets the identifier of the application in Relativity.
		/// </summary>
		public Guid ApplicationGUID { get; set; }

		/// <summary>
		/// Gets or sets the version(major, minor, build, revision) of the application.
		/// </summary>
		public string Version { get; set; }

		/// <summary>
		/// Gets or sets the file name as follows globalIdentifier.rap.
		/// </summary>
		public string FileName { get; set; }

		/// <summary>
		/// Gets or sets the friendly URL that is used to access sites with LibraryApplication installed.
		/// </summary>
		public string UserFriendlyURL { get; set; }

		/// <summary>
		/// Gets or sets the TreeView location like "LibraryApplication;Application".
		/// </summary>
		public string TreeView { get; set; }
	}
}
