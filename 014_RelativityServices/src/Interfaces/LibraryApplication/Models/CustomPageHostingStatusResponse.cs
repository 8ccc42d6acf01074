namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Net;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents the status of an application's custom page's hosting infrastructure.
	/// </summary>
	public class CustomPageHostingStatusResponse : HostingStatusResponse
	{
		/// <summary>
		/// Gets or sets the custom page starting point object.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> CustomPage { get; set; }

		/// <summary>
		/// Gets or sets the response status code.
		/// </summary>
		public HttpStatusCode StatusCode { get; set; }
	}
}
