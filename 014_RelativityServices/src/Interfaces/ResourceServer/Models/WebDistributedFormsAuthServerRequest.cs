/*
 * Update payload for a distributed web forms-auth server, limited to status, keywords and notes.
 * It is created empty or copied from a WebDistributedFormsAuthServerResponse.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;

	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	public class WebDistributedFormsAuthServerRequest : IHaveStatus, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public WebDistributedFormsAuthServerRequest()
		{
		}

		/// <summary>
		/// Throws ArgumentNullException on a null response. Otherwise it copies the keyword and
		/// note strings as they are and rebuilds status as an ObjectIdentifier.
		/// </summary>
		public WebDistributedFormsAuthServerRequest(WebDistributedFormsAuthServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			this.Status = new ObjectIdentifier(response.Status);
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}
		
		public static implicit operator WebDistributedFormsAuthServerRequest(WebDistributedFormsAuthServerResponse response)
		{
			return new WebDistributedFormsAuthServerRequest(response);
		}
	}
}
