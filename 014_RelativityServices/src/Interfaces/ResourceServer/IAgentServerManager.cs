namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;

	/// <summary>
	/// Interface for the Agent Server Manager.
	/// </summary>
	[WebService("Agent Server Manager")]
	[ServiceAudience(Audience.Public)]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716: Identifiers should not match keywords", MessageId = "Interface", Justification = "More opinionated usage in documentation in future.")]
	[RoutePrefix("workspace/-1/agent-servers")]
	public interface IAgentServerManager : IDisposable
	{
		/// <summary>
		/// Reads the specified resource server by server ID.
		/// </summary>
		/// <param name="serverID">The resource server identifier.</param>
		/// <returns>Returns an instance of <see cref="AgentServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}")]
		Task<AgentServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Reads the specified resource server by server ID.
		/// </summary>
		/// <param name="serverID">The resource server identifier.</param>
		/// <param name="includeMetadata">if true, include metadata; otherwise exclude.</param>
		/// <param name="includeActions">if true, include actions; otherwise exclude; available only if metadata is requested.</param>
		/// <returns>Returns an instance of <see cref="AgentServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<AgentServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates the specified resource server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The resource server identifier.</param>
		/// <param name="request">The resource server request to use for update.</param>
		/// <returns>Returns an instance of <see cref="AgentServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<AgentServerResponse> UpdateAsync(int serverID, AgentServerRequest request);

		/// <summary>
		/// Updates the specified resource server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The resource server identifier.</param>
		/// <param name="request">The resource server request to use for update.</param>
		/// <param name="lastModifiedOn">The last modified on.</param>
		/// <returns>Returns an instance of <see cref="AgentServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<AgentServerResponse> UpdateAsync(int serverID, AgentServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Restart service on specified agent server
		/// </summary>
		/// <param name="serverID">The resource server identifier.</param>
		/// <returns>Task.</returns>
		[HttpPost, Route("{serverID:int}/restart-windows-service")]
		Task RestartWindowsServiceAsync(int serverID);
	}
}
