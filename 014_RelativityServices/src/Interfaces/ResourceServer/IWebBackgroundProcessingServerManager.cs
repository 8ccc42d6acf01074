namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Background Processing Server Manager object
	/// </summary>
	[WebService("Web Background Processing Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-background-processing-servers")]
	public interface IWebBackgroundProcessingServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Background Processing Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Background Processing Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebBackgroundProcessingServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Background Processing Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Background Processing Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebBackgroundProcessingServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Background Processing Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Background Processing Server</param>
		/// <param name="request">Web Background Processing Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Background Processing Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebBackgroundProcessingServerResponse> UpdateAsync(int serverID, WebBackgroundProcessingServerRequest request);

		/// <summary>
		/// Updates an existing Web Background Processing Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Background Processing Server</param>
		/// <param name="request">The Web Background Processing Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Background Processing Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebBackgroundProcessingServerResponse> UpdateAsync(int serverID, WebBackgroundProcessingServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Restart the agent windows service on the web background processing server corresponding to the serverID
		/// </summary>
		/// <param name="serverID">The identifier for the Web Background Processing Server</param>
		/// <returns>The task to be awaited</returns>
		[HttpPost]
		[Route("{serverID:int}/restart-windows-service")]
		Task RestartWindowsServiceAsync(int serverID);
	}
}
