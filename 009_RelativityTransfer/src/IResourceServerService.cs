namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Resource Server service can work only from EDDS context.
	/// </summary>
	public interface IResourceServerService
	{
		/// <summary>
		/// Gets a description of a client transfer connection to Relativity.
		/// </summary>
		RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets a maximum number of retry attempts before a communication failure should be reported.
		/// </summary>
		int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets a maximum amount of time in seconds before a communication failure should be reported.
		/// </summary>
		double TimeoutSeconds { get; set; }

		/// <summary>
		/// Gets file share resource servers.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(CancellationToken token);

		/// <summary>
		/// Gets a list of File Share resource servers.
		/// </summary>
		/// <param name="resourceServers">List of resource servers.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="resourceServers"/> is <c>null</c>.</exception>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(
			IEnumerable<ResourceServer> resourceServers,
			CancellationToken token);

		/// <summary>
		/// Gets file share resource servers based on the specified condition.
		/// </summary>
		/// <param name="condition">The condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="condition"/> is <c>null</c>.</exception>
		/// <returns>File share resource servers.</returns>
		Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(string condition, CancellationToken token);

		/// <summary>
		/// Gets resource servers.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>Resource servers.</returns>
		Task<IEnumerable<ResourceServer>> GetResourceServersAsync(CancellationToken token);

		/// <summary>
		/// Gets resource servers based on the specified condition.
		/// </summary>
		/// <param name="condition">The condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="condition"/> is <c>null</c>.</exception>
		/// <returns>Resource servers.</returns>
		Task<IEnumerable<ResourceServer>> GetResourceServersAsync(string condition, CancellationToken token);

		/// <summary>
		/// Gets resource servers based on the specified condition.
		/// </summary>
		/// <param name="condition">The condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="condition"/> is <c>null</c>.</exception>
		/// <returns>SQL resource servers.</returns>
		Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(string condition, CancellationToken token);
	}
}
