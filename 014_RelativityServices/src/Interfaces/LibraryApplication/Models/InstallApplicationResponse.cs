namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a response object for an application install request.
	/// </summary>
	public class InstallApplicationResponse : IInstallApplicationResponse
	{
		/// <summary>
		/// Gets or sets the identifier of the installed application.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets messages.
		/// </summary>
		public List<string> Messages { get; set; }

		/// <summary>
		/// Gets or sets the results of the mass operation.
		/// </summary>
		public List<InstallApplicationResult> Results { get; set; }
	}
}
