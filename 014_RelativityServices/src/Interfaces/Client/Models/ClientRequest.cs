using System;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Client.Models
{
	/// <summary>
	/// A Relativity client
	/// </summary>
	public class ClientRequest : IHaveKeywordsAndNotes
	{
		/// <summary>
		/// Gets or sets the Client name
		/// </summary>
		/// <remarks>
		/// Is a double bound property
		/// </remarks>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the Client number
		/// </summary>
		/// <remarks>
		/// Is a double bound property
		/// </remarks>
		public string Number { get; set; }

		/// <summary>
		/// Gets or sets the status of the Client
		/// </summary>
		/// <remarks>
		/// Is a double bound property
		/// </remarks>
		public ObjectIdentifier Status { get; set; }

		/// <summary>
		/// Represents the keywords associated with this Client
		/// </summary>
		/// <remarks>
		/// Is a double bound property
		/// </remarks>
		public string Keywords { get; set; }

		/// <summary>
		/// Represents the notes associated with this Client
		/// </summary>
		/// <remarks>
		/// Is a double bound property
		/// </remarks>
		public string Notes { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="ClientRequest"/> class.
		/// </summary>
		public ClientRequest()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ClientRequest"/> class.
		/// </summary>
		/// <param name="clientResponse">To base new instance on.</param>
		/// <exception cref="ArgumentNullException">clientResponse was null.</exception>
		public ClientRequest(ClientResponse clientResponse)
		{
			// Reject null before copying so the failure names the argument instead of surfacing as
			// a NullReferenceException.
			if (clientResponse == null)
			{
				throw new ArgumentNullException("clientResponse");
			}

			// The properties are copied as references, not cloned. Status is a
			// DisplayableObjectIdentifier on the response and is stored here as its
			// ObjectIdentifier base, so the same instance is shared with the response.
			this.Name = clientResponse.Name;
			this.Number = clientResponse.Number;
			this.Status = clientResponse.Status;
			this.Keywords = clientResponse.Keywords;
			this.Notes = clientResponse.Notes;
		}

		/// <summary>
		/// Converts valid existing instance of ClientResponse to a new instance of ClientRequest.
		/// </summary>
		/// <param name="clientResponse">Existing instance of ClientResponse to create a new ClientRequest from.</param>
		/// <returns>new ClientRequest.</returns>
		/// <exception cref="ArgumentNullException">clientResponse was null.</exception>
		public static implicit operator ClientRequest(ClientResponse clientResponse)
		{
			// Because this conversion is implicit, assigning a null ClientResponse to a
			// ClientRequest throws ArgumentNullException instead of yielding null.
			return new ClientRequest(clientResponse);
		}
	}
}
