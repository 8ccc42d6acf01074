namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Windows Authentication Server Manager object
	/// </summary>
	[WebService("Web Windows Authentication Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-windows-auth-servers")]
	public interface IWebWindowsAuthServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Windows Authentication Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Windows Authentication Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebWindowsAuthServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Windows Authentication Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Windows Authentication Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebWindowsAuthServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Windows Authentication Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Windows Authentication Server</param>
		/// <param name="request">Web Windows Authentication Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Windows Authentication Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebWindowsAuthServerResponse> UpdateAsync(int serverID, WebWindowsAuthServerRequest request);

		/// <summary>
		/// Updates an existing Web Windows Authentication Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Windows Authentication Server</param>
		/// <param name="request">The Web Windows Authentication Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Windows Authentication Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebWindowsAuthServerResponse> UpdateAsync(int serverID, WebWindowsAuthServerRequest request, DateTime lastModifiedOn);
	}
}
