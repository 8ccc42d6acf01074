namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.LibraryApplication.Models.Query;

	/// <summary>
	/// Response object for application install searches.
	/// </summary>
	public class ApplicationInstallSearchResponse : QueryResponse
	{
		/// <summary>
		/// Gets or sets the application installs found.
		/// </summary>
		public List<ApplicationInstallSearchItem> Results { get; set; }

		/// <summary>
		/// Gets or sets install status counts by status code.
		/// </summary>
		public InstallStatusSummary Summary { get; set; }
	}
}
