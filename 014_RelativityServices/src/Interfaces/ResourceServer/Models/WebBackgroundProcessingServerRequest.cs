/*
 * Update payload for a web background processing server that holds only status, keywords and
 * notes. It can start empty or be copied from a WebBackgroundProcessingServerResponse, directly or
 * through the implicit conversion.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	public class WebBackgroundProcessingServerRequest : IHaveStatus, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }
		
		public WebBackgroundProcessingServerRequest()
		{
		}

		public WebBackgroundProcessingServerRequest(WebBackgroundProcessingServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			// Converts the displayable status into a plain ObjectIdentifier; read-only response
			// data such as WindowsServiceStatus is not carried over.
			this.Status = new ObjectIdentifier(response.Status);
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}

		public static implicit operator WebBackgroundProcessingServerRequest(WebBackgroundProcessingServerResponse response)
		{
			return new WebBackgroundProcessingServerRequest(response);
		}
	}
}
