namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Response object for application install cancellations.
	/// </summary>
	public class CancelApplicationInstallResponse
	{
		/// <summary>
		/// Gets or sets results for the individual cancellations.
		/// </summary>
		public List<CancelApplicationInstallResult> Results { get; set; }

		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }
	}
}
