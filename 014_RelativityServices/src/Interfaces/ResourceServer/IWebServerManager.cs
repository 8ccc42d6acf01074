namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Server Manager object
	/// </summary>
	[WebService("Web Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-servers")]
	public interface IWebServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Server</param>
		/// <param name="request">Web Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebServerResponse> UpdateAsync(int serverID, WebServerRequest request);

		/// <summary>
		/// Updates an existing Web Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Server</param>
		/// <param name="request">The Web Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebServerResponse> UpdateAsync(int serverID, WebServerRequest request, DateTime lastModifiedOn);
	}
}
