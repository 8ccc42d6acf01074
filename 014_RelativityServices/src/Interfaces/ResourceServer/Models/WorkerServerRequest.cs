namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System.Collections.Generic;
	using System.Linq;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// A request to send to create or update a worker server.
	/// </summary>
	public class WorkerServerRequest : IHaveKeywordsAndNotes
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="WorkerServerRequest"/> class.
		/// </summary>
		public WorkerServerRequest()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="WorkerServerRequest"/> class.
		/// </summary>
		/// <param name="response">
		/// The response from a worker server read query.
		/// </param>
		public WorkerServerRequest(WorkerServerResponse response)
		{
			if (response == null)
			{
				throw new System.ArgumentNullException(nameof(response));
			}

			// A null list on the response stays null here rather than becoming an empty list, so
			// the two cases stay distinct for the service.
			this.WorkerDesignatedWork = response.WorkerDesignatedWork?.Select(
				workIdentifier => new ObjectIdentifier(workIdentifier)).ToList();

			// Keywords and notes are the only other values carried over; type, status, version,
			// thread counts and the manager server are read-only on the response.
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}

		/// <summary>
		/// Gets or sets the list of DesignatedWork Identifiers for this worker.
		/// </summary>
		public List<ObjectIdentifier> WorkerDesignatedWork
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the keywords.
		/// </summary>
		public string Keywords
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the notes.
		/// </summary>
		public string Notes
		{
			get;
			set;
		}

		/// <summary>
		/// Converts a Worker Server response object into a request object.
		/// </summary>
		/// <param name="response">
		/// The response to be converted.
		/// </param>
		public static implicit operator WorkerServerRequest(WorkerServerResponse response)
		{
			// Implicit conversion lets a read response be passed wherever a request is expected. A
			// null response throws ArgumentNullException from the constructor.
			return new WorkerServerRequest(response);
		}
	}
}
