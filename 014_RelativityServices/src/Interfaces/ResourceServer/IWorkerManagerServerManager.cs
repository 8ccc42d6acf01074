namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Worker Manager Server Manager object
	/// </summary>
	[WebService("Worker Manager Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/worker-manager-servers")]
	public interface IWorkerManagerServerManager : IDisposable
	{
		/// <summary>
		/// Creates a new instance of a Worker Manager Server
		/// </summary>
		/// <param name="request">Worker Manager Server Request object that defines the initial field value pairs for the new WorkerManagerServer instance</param>
		/// <returns>The newly created Worker Manager Server Response</returns>
		[HttpPost]
		[Route("")]
		Task<WorkerManagerServerResponse> CreateAsync(WorkerManagerServerRequest request);

		/// <summary>
		/// Retrieves an existing Worker Manager Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Worker Manager Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WorkerManagerServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Worker Manager Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Worker Manager Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WorkerManagerServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Worker Manager Server
		/// </summary>
		/// <param name="serverID">Identifier for the Worker Manager Server</param>
		/// <param name="request">Worker Manager Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Worker Manager Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WorkerManagerServerResponse> UpdateAsync(int serverID, WorkerManagerServerRequest request);

		/// <summary>
		/// Updates an existing Worker Manager Server
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Manager Server</param>
		/// <param name="request">The Worker Manager Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Worker Manager Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WorkerManagerServerResponse> UpdateAsync(int serverID, WorkerManagerServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes an existing Worker Manager Server
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Manager Server</param>
		/// <returns>The task to be awaited</returns>
		[HttpDelete]
		[Route("{serverID:int}")]
		Task DeleteAsync(int serverID);

		/// <summary>
		/// Get the default values for a new instance of a Worker Manager Server
		/// </summary>
		/// <returns>Worker Manager Server Default Values Response object</returns>
		[HttpGet]
		[Route("default-field-values")]
		Task<WorkerManagerServerDefaultValuesResponse> GetDefaultFieldValuesAsync();
	}
}
