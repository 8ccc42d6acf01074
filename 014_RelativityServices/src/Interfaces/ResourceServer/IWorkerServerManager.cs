namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;
	using Relativity.Services.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Worker Server Manager object
	/// </summary>
	[WebService("Worker Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/worker-servers")]
	public interface IWorkerServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Worker Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Worker Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WorkerServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Worker Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Worker Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WorkerServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Worker Server
		/// </summary>
		/// <param name="serverID">Identifier for the Worker Server</param>
		/// <param name="request">Worker Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Worker Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WorkerServerResponse> UpdateAsync(int serverID, WorkerServerRequest request);

		/// <summary>
		/// Updates an existing Worker Server
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Server</param>
		/// <param name="request">The Worker Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Worker Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WorkerServerResponse> UpdateAsync(int serverID, WorkerServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Gets all designated work types eligible to be added to a particular Worker Server
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Server</param>
		/// <returns>The Enableable Object Identifiers for each designated work type eligible to be added to a particular Worker Server</returns>
		[HttpGet]
		[Route("{serverID:int}/eligible-designated-work")]
		Task<System.Collections.Generic.List<Relativity.Services.ResourceServer.Models.EnableableObjectIdentifier>>
			GetEligibleWorkerDesignatedWorkAsync(int serverID);

		/// <summary>
		/// Starts a worker service on a remote Relativity instance
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Server</param>
		/// <returns>The task to be awaited</returns>
		[HttpPost]
		[Route("{serverID:int}/start-worker")]
		Task StartWorkerAsync(int serverID);

		/// <summary>
		/// Stops a worker service on a remote Relativity instance
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Server</param>
		/// <returns>The task to be awaited</returns>
		[HttpPost]
		[Route("{serverID:int}/stop-worker")]
		Task StopWorkerAsync(int serverID);

		/// <summary>
		/// Enables processing license and its features on a remote Relativity instance
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Server</param>
		/// <returns>The task to be awaited</returns>
		[HttpPost]
		[Route("{serverID:int}/enable-processing-license")]
		Task EnableProcessingLicenseAsync(int serverID);

		/// <summary>
		/// Disables processing license and its features on a remote Relativity instance
		/// </summary>
		/// <param name="serverID">The identifier for the Worker Server</param>
		/// <returns>The task to be awaited</returns>
		[HttpPost]
		[Route("{serverID:int}/disable-processing-license")]
		Task DisableProcessingLicenseAsync(int serverID);
	}
}
