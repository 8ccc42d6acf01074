namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Distributed Server Manager object
	/// </summary>
	[WebService("Web Distributed Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-distributed-servers")]
	public interface IWebDistributedServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Distributed Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Distributed Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebDistributedServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Distributed Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Distributed Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebDistributedServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Distributed Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Distributed Server</param>
		/// <param name="request">Web Distributed Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Distributed Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebDistributedServerResponse> UpdateAsync(int serverID, WebDistributedServerRequest request);

		/// <summary>
		/// Updates an existing Web Distributed Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Distributed Server</param>
		/// <param name="request">The Web Distributed Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Distributed Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebDistributedServerResponse> UpdateAsync(int serverID, WebDistributedServerRequest request, DateTime lastModifiedOn);
	}
}
