namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the Services Server Manager object
	/// </summary>
	[WebService("Services Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/services-servers")]
	public interface IServicesServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing Services Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>Services Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<ServicesServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing Services Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>Services Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<ServicesServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing Services Server
		/// </summary>
		/// <param name="serverID">Identifier for the Services Server</param>
		/// <param name="request">Services Server Request object containing the updated field value pairs</param>
		/// <returns>The updated Services Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<ServicesServerResponse> UpdateAsync(int serverID, ServicesServerRequest request);

		/// <summary>
		/// Updates an existing Services Server
		/// </summary>
		/// <param name="serverID">The identifier for the Services Server</param>
		/// <param name="request">The Services Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated Services Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<ServicesServerResponse> UpdateAsync(int serverID, ServicesServerRequest request, DateTime lastModifiedOn);
	}
}
