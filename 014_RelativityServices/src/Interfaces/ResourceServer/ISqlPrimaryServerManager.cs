namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// This interface represents the SQL Primary Server Manager object
	/// </summary>
	[WebService("SQL Primary Server Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/-1/sql-primary-servers")]
	public interface ISqlPrimaryServerManager : IDisposable
	{
		/// <summary>
		/// Retrieves an existing SQL Primary Server
		/// </summary>
		/// <param name="serverID">Identifier for the Instance</param>
		/// <returns>SQL Primary Server Response object for given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}")]
		Task<SqlPrimaryServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Retrieves an existing SQL Primary Server with optional metadata and actions
		/// </summary>
		/// <param name="serverID">Identifier for the Server</param>
		/// <param name="includeMetadata">Determines whether to include instance metadata in the response.</param>
		/// <param name="includeActions">Determines whether to include available list of actions in the response.</param>
		/// <returns>SQL Primary Server Response object, including optional metadata and actions, given its identifier</returns>
		[HttpGet]
		[Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<SqlPrimaryServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing SQL Primary Server
		/// </summary>
		/// <param name="serverID">Identifier for the SQL Primary Server</param>
		/// <param name="request">SQL Primary Server Request object containing the updated field value pairs</param>
		/// <returns>The updated SQL Primary Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<SqlPrimaryServerResponse> UpdateAsync(int serverID, SqlPrimaryServerRequest request);

		/// <summary>
		/// Updates an existing SQL Primary Server
		/// </summary>
		/// <param name="serverID">The identifier for the SQL Primary Server</param>
		/// <param name="request">The SQL Primary Server Request object containing the updated field value pairs</param>
		/// <param name="lastModifiedOn">The timestamp of the previous update operation</param>
		/// <returns>The updated SQL Primary Server Response</returns>
		[HttpPut]
		[Route("{serverID:int}")]
		Task<SqlPrimaryServerResponse> UpdateAsync(int serverID, SqlPrimaryServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Checks to see if the Artifact ID of a SQL Primary Server is the last
		/// the last one visible to the user after filtering.
		/// This is used when attempting to determine if a server can be safely deleted
		/// and certain SQL steps would need to be completed.
		/// </summary>
		/// <param name="serverID">The identifier for the SQL Primary Server</param>
		/// <returns>true if the server ID is the last visible to the user.</returns>
		[HttpGet]
		[Route("{serverID:int}/is-last-visible-server")]
		Task<bool> IsLastVisibleServerAsync(int serverID);
	}
}
