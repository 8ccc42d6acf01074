namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	/// <summary>
	/// Request used by the agent server service.
	/// </summary>
	public class AgentServerRequest : IHaveStatus, IHaveTemporaryDirectory, IHaveKeywordsAndNotes
	{
		/// <summary>
		/// Gets or sets the status.
		/// </summary>
		/// <value>
		/// The status.
		/// </value>
		public ObjectIdentifier Status { get; set; }
		
		/// <summary>
		/// Gets or sets the temporary directory.
		/// </summary>
		/// <value>
		/// The temporary directory.
		/// </value>
		public string TemporaryDirectory { get; set; }
		
		/// <summary>
		///   <para>
		///Gets or sets the keywords.
		///  </para>
		/// </summary>
		/// <value>
		///   <para>
		/// The keywords.
		///  </para>
		/// </value>
		public string Keywords { get; set; }

		/// <summary>
		///   <para>
		///Gets or sets the notes.
		///  </para>
		/// </summary>
		/// <value>
		///   <para>
		/// The notes.
		///  </para>
		/// </value>
		public string Notes { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="AgentServerRequest"/> class.
		/// </summary>
		public AgentServerRequest()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AgentServerRequest"/> class with all properties populated via <paramref name="response"/>.
		/// </summary>
		/// <param name="response">The response.</param>
		public AgentServerRequest(AgentServerResponse response)
		{
			// Fails at once, before any field is copied.
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			// Only the editable fields are copied; the response's Status reference is shared, not
			// cloned.
			this.Status = response.Status;
			this.TemporaryDirectory = response.TemporaryDirectory;
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}

		/// <summary>
		/// Defines an implicit conversion of a response to a request.
		/// </summary>
		/// <param name="response">The response.</param>
		/// <returns> The <see cref="T:AgentServerRequest"/>.</returns>
		public static implicit operator AgentServerRequest(AgentServerResponse response)
		{
			// Lets a response be passed where a request is expected; a null response throws
			// ArgumentNullException.
			return new AgentServerRequest(response);
		}
		
	}
}
