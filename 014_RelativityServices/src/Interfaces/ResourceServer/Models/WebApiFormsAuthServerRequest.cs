using System;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	/// <summary>
	/// Edit body for a Web API forms-auth server: only status, keywords and notes can change.
	/// </summary>
	public class WebApiFormsAuthServerRequest : IHaveStatus, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public WebApiFormsAuthServerRequest()
		{
		}

		/// <summary>Initializes a new instance of the <see cref="WebApiFormsAuthServerRequest" /> class by copying the properties of response.</summary>
		/// <param name="response">Web API Forms Auth to copy properties of.</param>
		public WebApiFormsAuthServerRequest(WebApiFormsAuthServerResponse response)
		{
			// A null response is rejected here instead of failing on member access.
			if (response == null)
			{
				throw new ArgumentNullException(nameof(response));
			}
			// Narrowed to a plain identifier; the display name is not sent back.
			Status = new ObjectIdentifier(response.Status);
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Allow implicit conversion of <see cref="WebApiFormsAuthServerResponse" /> object to <see cref="WebApiFormsAuthServerRequest" /> by using <see cref="WebApiFormsAuthServerRequest" /> copy constructor.</summary>
		/// <param name="response">Web API Forms Auth to copy properties of.</param>
		public static implicit operator WebApiFormsAuthServerRequest(WebApiFormsAuthServerResponse response)
		{
			return new WebApiFormsAuthServerRequest(response);
		}
	}
}
