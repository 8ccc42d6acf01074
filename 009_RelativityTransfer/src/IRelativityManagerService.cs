namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    /// Provides simple access to an instance of Relativity. 
    /// </summary>
    public interface IRelativityManagerService : IDisposable
    {
        /// <summary>
        /// Gets the connection information.
        /// </summary>
        RelativityConnectionInfo ConnectionInfo { get; }

        /// <summary>
        ///     Gets the instance settings.
        /// </summary>
        /// <param name="token">Cancellation token fow long running operation.</param>
        /// <returns>The collection of instance settings.</returns>
        Task<IEnumerable<InstanceSetting>> GetInstanceSettingsAsync(CancellationToken token);

        /// <summary>
        /// Gets a specific instance setting.
        /// </summary>
        Task<InstanceSetting> GetSingleInstanceSettingAsync(string section, string name, CancellationToken token);

        /// <summary>
        /// Retruns a flag indicating whether deployment is cloud based.
        /// </summary>
        /// <returns>Returns true if cloud instance, otherwise False.</returns>
        Task<bool> GetCloudInstanceAsync(CancellationToken token);

        /// <summary>
        /// Gets the BCP mapped path based on client IP and provided workspace ID.
        /// </summary>
        /// <param name="workspaceId">The workspace ID.</param>
        Task<string> GetBcpSharePathAsync(int workspaceId, CancellationToken token);
    }
}
