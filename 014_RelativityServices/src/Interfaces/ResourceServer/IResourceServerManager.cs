namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Interface for the Resource Server Manager.
	/// </summary>
	[WebService("Resource Server Manager")]
	[ServiceAudience(Audience.Public)]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716: Identifiers should not match keywords", MessageId = "Interface", Justification = "More opinionated usage in documentation in future.")]
	[RoutePrefix("workspace/-1/resource-servers")]
	public interface IResourceServerManager : IDisposable
	{
		/// <summary>
		/// Reads the specified resource server by server ID.
		/// </summary>
		/// <param name="serverID">The resource server identifier.</param>
		/// <returns>Returns an instance of <see cref="ResourceServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}")]
		Task<ResourceServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Reads the server types.
		/// </summary>
		/// <returns>Returns an instance of <see cref="List{ServerTypeResponse}"/>.</returns>
		[HttpGet, Route("types")]
		Task<List<ServerTypeResponse>> ReadServerTypesAsync();

		/// <summary>
		/// Reads the eligible statuses.
		/// </summary>
		/// <returns>Returns an instance of <see cref="List{DisplayableObjectIdentifier}"/>.</returns>
		[HttpGet, Route("eligible-statuses")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleStatusesAsync();
	}
}
