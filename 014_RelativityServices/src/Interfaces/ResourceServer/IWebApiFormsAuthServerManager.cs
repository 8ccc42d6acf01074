namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Web Api Forms Authentication Server Manager object
	/// </summary>
	[WebService("Web Api Forms Authentication Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/web-api-forms-auth-servers")]
	public interface IWebApiFormsAuthServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Web Api Forms Authentication Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Web Api Forms Authentication Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<WebApiFormsAuthServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Web Api Forms Authentication Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Web Api Forms Authentication Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WebApiFormsAuthServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Web Api Forms Authentication Server
		/// </summary>
		/// <param name="serverID">Identifier for the Web Api Forms Authentication Server</param>
		/// <param name="request">Web Api Forms Authentication Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Web Api Forms Authentication Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebApiFormsAuthServerResponse> UpdateAsync(int serverID, WebApiFormsAuthServerRequest request);

		/// <summary>
		/// Updates an existing Web Api Forms Authentication Server
		/// </summary>
		/// <param name="serverID">The identifier for the Web Api Forms Authentication Server</param>
		/// <param name="request">The Web Api Forms Authentication Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Web Api Forms Authentication Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<WebApiFormsAuthServerResponse> UpdateAsync(int serverID, WebApiFormsAuthServerRequest request, DateTime lastModifiedOn);
	}
}
