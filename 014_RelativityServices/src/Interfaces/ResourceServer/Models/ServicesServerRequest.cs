using System;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	/// <summary>
	/// Edit body for a services server: only status, keywords and notes can change.
	/// </summary>
	public class ServicesServerRequest : IHaveStatus, IHaveKeywordsAndNotes
	{
		public ObjectIdentifier Status { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public ServicesServerRequest()
		{
		}

		/// <summary>Initializes a new instance of the <see cref="ServicesServerRequest" /> class by copying the properties of response.</summary>
		/// <param name="response">Server to copy properties of.</param>
		public ServicesServerRequest(ServicesServerResponse response)
		{
			// A null response is rejected here instead of failing on member access.
			if (response == null)
			{
				throw new ArgumentNullException(nameof(response));
			}
			// The status is narrowed to a plain identifier; its display name is dropped.
			Status = new ObjectIdentifier(response.Status);
			Keywords = response.Keywords;
			Notes = response.Notes;
		}

		/// <summary>Allow implicit conversion of <see cref="ServicesServerResponse" /> object to <see cref="ServicesServerRequest" /> by using <see cref="ServicesServerRequest" /> copy constructor.</summary>
		/// <param name="response">Server to copy properties of.</param>
		public static implicit operator ServicesServerRequest(ServicesServerResponse response)
		{
			return new ServicesServerRequest(response);
		}
	}
}
