namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Api Server Manager object
	/// </summary>
	[WebService("Web Api Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-api-servers")]
	public interface IWebApiServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Api Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Api Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebApiServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Api Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Api Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebApiServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Api Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Api Server</param>
		/// <param name="request">Web Api Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Api Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebApiServerResponse> UpdateAsync(int serverID, WebApiServerRequest request);

		/// <summary>
		/// Updates an existing Web Api Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Api Server</param>
		/// <param name="request">The Web Api Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Api Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebApiServerResponse> UpdateAsync(int serverID, WebApiServerRequest request, DateTime lastModifiedOn);
	}
}
