namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.ResourceServer.Models;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Interface for the Analytics Server Manager.
	/// </summary>
	[WebService("Analytics Server Manager")]
	[ServiceAudience(Audience.Public)]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716: Identifiers should not match keywords", MessageId = "Interface", Justification = "More opinionated usage in documentation in future.")]
	[RoutePrefix("workspace/-1/analytics-servers")]
	public interface IAnalyticsServerManager : IDisposable
	{
		/// <summary>
		/// Creates a new resource server given the specified analytics server request.
		/// </summary>
		/// <param name="request">The analytics server request for creation of a new analytics server.</param>
		/// <returns>Returns an instance of <see cref="AnalyticsServerResponse"/>.</returns>
		[HttpPost, Route("")]
		Task<AnalyticsServerResponse> CreateAsync(AnalyticsServerRequest request);

		/// <summary>
		/// Reads the specified analytics server by server ID.
		/// </summary>
		/// <param name="serverID">The analytics server identifier.</param>
		/// <returns>Returns an instance of <see cref="AnalyticsServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}")]
		Task<AnalyticsServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Reads the specified analytics server by server ID.
		/// </summary>
		/// <param name="serverID">The analytics server identifier.</param>
		/// <param name="includeMetadata">if true, include metadata; otherwise exclude.</param>
		/// <param name="includeActions">if true, include actions; otherwise exclude; available only if metadata is requested.</param>
		/// <returns>Returns an instance of <see cref="AnalyticsServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<AnalyticsServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates the specified analytics server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The analytics server identifier.</param>
		/// <param name="request">The analytics server request to use for update.</param>
		/// <returns>Returns an instance of <see cref="AnalyticsServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<AnalyticsServerResponse> UpdateAsync(int serverID, AnalyticsServerRequest request);

		/// <summary>
		/// Updates the specified analytics server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The analytics server identifier.</param>
		/// <param name="request">The analytics server request to use for update.</param>
		/// <param name="lastModifiedOn">The last modified on.</param>
		/// <returns>Returns an instance of <see cref="AnalyticsServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<AnalyticsServerResponse> UpdateAsync(int serverID, AnalyticsServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes the specified analytics server by server ID.
		/// </summary>
		/// <param name="serverID">The analytics server identifier.</param>
		/// <returns>Task.</returns>
		[HttpDelete, Route("{serverID:int}")]
		Task DeleteAsync(int serverID);

		/// <summary>
		/// Reads the default field values for the analytics server.
		/// </summary>
		/// <returns>Returns an instance of <see cref="AnalyticsServerDefaultValuesResponse"/>.</returns>
		[HttpGet, Route("default-field-values")]
		Task<AnalyticsServerDefaultValuesResponse> GetDefaultFieldValuesAsync();

		/// <summary>
		/// Reads the eligible analytics operations.
		/// </summary>
		/// <returns>List of <see cref="DisplayableObjectIdentifier"/>.</returns>
		[HttpGet, Route("eligible-analytics-operations")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleAnalyticsOperationsAsync();

		/// <summary>
		/// Restart service on specified analytics server.
		/// </summary>
		/// <param name="serverID">The analytics server identifier.</param>
		/// <returns>Task.</returns>
		[HttpPost, Route("{serverID:int}/restart-windows-service")]
		Task RestartWindowsServiceAsync(int serverID);

		/// <summary>
		/// Gets metadata of the AnalyticsServer object type.
		/// </summary>
		/// <returns>Instance of <see cref="Meta"/> in response message.</returns>
		[HttpGet, Route("metadata")]
		Task<Meta> GetMetadataAsync();
	}
}
