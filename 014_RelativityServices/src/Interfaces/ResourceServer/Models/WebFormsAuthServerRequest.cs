/*
 * Update payload for a web forms-auth server. Besides status, keywords and notes, it carries the
 * URL and the user load-balancing switch, and it can be built empty or copied from a
 * WebFormsAuthServerResponse.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	public class WebFormsAuthServerRequest : IHaveStatus, IHaveUrl, IHaveIsUserLoadBalancingEnabled, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Url { get; set; }

		public bool IsUserLoadBalancingEnabled { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public WebFormsAuthServerRequest()
		{
		}

		public WebFormsAuthServerRequest(WebFormsAuthServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			// Only the editable settings are copied; counters such as CurrentUserCount and
			// FailedRedirectionAttemptCount stay on the response.
			this.Status = new ObjectIdentifier(response.Status);
			this.Url = response.Url;
			this.IsUserLoadBalancingEnabled = response.IsUserLoadBalancingEnabled;
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}
		
		public static implicit operator WebFormsAuthServerRequest(WebFormsAuthServerResponse response)
		{
			return new WebFormsAuthServerRequest(response);
		}
	}
}
