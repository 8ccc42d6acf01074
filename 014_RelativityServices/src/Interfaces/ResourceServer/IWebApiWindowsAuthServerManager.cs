namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Api Windows Authentication Server Manager object
	/// </summary>
	[WebService("Web Api Windows Authentication Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-api-windows-auth-servers")]
	public interface IWebApiWindowsAuthServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Api Windows Authentication Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Api Windows Authentication Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebApiWindowsAuthServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Api Windows Authentication Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Api Windows Authentication Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebApiWindowsAuthServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Api Windows Authentication Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Api Windows Authentication Server</param>
		/// <param name="request">Web Api Windows Authentication Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Api Windows Authentication Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebApiWindowsAuthServerResponse> UpdateAsync(int serverID, WebApiWindowsAuthServerRequest request);

		/// <summary>
		/// Updates an existing Web Api Windows Authentication Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Api Windows Authentication Server</param>
		/// <param name="request">The Web Api Windows Authentication Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Api Windows Authentication Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebApiWindowsAuthServerResponse> UpdateAsync(int serverID, WebApiWindowsAuthServerRequest request, DateTime lastModifiedOn);
	}
}
