/*
 * Update payload for a web Windows-auth server with status, URL, the user load-balancing switch,
 * keywords and notes. It is made empty or copied from a WebWindowsAuthServerResponse.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	public class WebWindowsAuthServerRequest : IHaveStatus, IHaveUrl, IHaveIsUserLoadBalancingEnabled, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Url { get; set; }

		public bool IsUserLoadBalancingEnabled { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }
		
		public WebWindowsAuthServerRequest()
		{
		}

		/// <summary>
		/// Throws ArgumentNullException on null. Otherwise status becomes a plain ObjectIdentifier,
		/// and the URL, load-balancing flag, keywords and notes are copied unchanged, leaving
		/// counters and audit fields behind.
		/// </summary>
		public WebWindowsAuthServerRequest(WebWindowsAuthServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			this.Status = new ObjectIdentifier(response.Status);
			this.Url = response.Url;
			this.IsUserLoadBalancingEnabled = response.IsUserLoadBalancingEnabled;
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}

		public static implicit operator WebWindowsAuthServerRequest(WebWindowsAuthServerResponse response)
		{
			return new WebWindowsAuthServerRequest(response);
		}
	}
}
