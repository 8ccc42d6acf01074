namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	/// <summary>
	/// Represents the status of an application's hosting infrastructure.
	/// </summary>
	public class ApplicationHostingStatusResponse : HostingStatusResponse
	{
		/// <summary>
		/// Gets or sets list of status for application's custom pages.
		/// </summary>
		public List<CustomPageHostingStatusResponse> CustomPages { get; set; }
	}
}
