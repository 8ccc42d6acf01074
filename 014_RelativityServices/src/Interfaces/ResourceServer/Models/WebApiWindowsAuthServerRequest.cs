/*
 * Builds the update payload for a web API Windows-auth server, either empty or copied from a
 * WebApiWindowsAuthServerResponse. It keeps only the editable status, keywords and notes.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	public class WebApiWindowsAuthServerRequest : IHaveStatus, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }
		
		public WebApiWindowsAuthServerRequest()
		{
		}

		public WebApiWindowsAuthServerRequest(WebApiWindowsAuthServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			// Status is rebuilt as a plain ObjectIdentifier from the response's displayable
			// status. Type, version, audit fields, meta and actions are not carried over.
			this.Status = new ObjectIdentifier(response.Status);
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}

		public static implicit operator WebApiWindowsAuthServerRequest(WebApiWindowsAuthServerResponse response)
		{
			return new WebApiWindowsAuthServerRequest(response);
		}
	}
}
