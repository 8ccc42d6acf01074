namespace Relativity.Transfer
{
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    ///     Managed storage locations in Relativity.
    /// </summary>
    public interface IResourcePoolService
    {
        #region Properties

        /// <summary>
        ///     Gets the connection information.
        /// </summary>
        RelativityConnectionInfo ConnectionInfo { get; }

        /// <summary>
        ///     Gets or sets the maximum number of retry attempts.
        /// </summary>
        int MaxRetryAttempts { get; set; }

        /// <summary>
        ///     Gets or sets the maximum number of seconds before the web request times out.
        /// </summary>
        double TimeoutSeconds { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        ///     Returns a resource pool by name.
        /// </summary>
        /// <param name="name">
        ///     The exact name.
        /// </param>
        /// <param name="token">
        ///     Cancellation token for operation cancel.
        /// </param>
        /// <returns>
        ///     The resource pool. 
        /// </returns>
        /// <exception cref="TransferException">
        ///     Thrown when more than one defined resource pool is returned with the given
        ///     name.
        /// </exception>
        Task<ResourcePool> GetResourcePoolAsync(string name, CancellationToken token);

        /// <summary>
        ///     Returns a collection of all resource pools.
        /// </summary>
        /// <param name="token">
        ///     Cancellation token for operation cancel.
        /// </param>
        /// <returns>
        ///     The collection of resource pools.
        /// </returns>
        Task<IEnumerable<ResourcePool>> GetResourcePoolsAsync(CancellationToken token);

        /// <summary>
        ///     Returns a collection of resource pools that match the condition.
        /// </summary>
        /// <param name="condition">
        ///     The condition.
        /// </param>
        /// <param name="token">
        ///     Cancellation token for operation cancel.
        /// </param>
        /// <returns>
        ///     The collection of resource pools.
        /// </returns>
        /// <remarks>
        ///     Example usage:
        ///     <code>GetResourcePoolsAsync("[Name] LIKE '%test%'")</code>
        /// </remarks>
        Task<IEnumerable<ResourcePool>> GetResourcePoolsAsync(string condition, CancellationToken token);

        /// <summary>
        /// Returns a collection of resource servers belonging to the resource pool.
        /// </summary>
        /// <param name="pool">
        /// The resource pool.
        /// </param>
        /// <param name="token">
        /// Cancellation token for operation cancel.
        /// </param>
        /// <returns>
        /// The collection of resource servers.
        /// </returns>
        Task<IEnumerable<ResourceServer>> GetResourceServersAsync(ResourcePool pool, CancellationToken token);

        /// <summary>
        /// Returns a collection of resource servers belonging to the resource pool and that match the condition.
        /// </summary>
        /// <param name="pool">
        /// The resource pool.
        /// </param>
        /// <param name="condition">
        /// The condition.
        /// </param>
        /// <param name="token">
        /// Cancellation token for operation cancel.
        /// </param>
        /// <returns>
        /// The collection of resource servers.
        /// </returns>
        Task<IEnumerable<ResourceServer>> GetResourceServersAsync(ResourcePool pool, string condition, CancellationToken token);

        #endregion Methods
    }
}
