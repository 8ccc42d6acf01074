using System;

namespace Relativity.Kepler.Services
{
    /// <summary>
    /// Service Probe interface.
    /// </summary>
    public interface IProbes
    {
        /// <summary>
        /// Implements a live probe that determines if
        /// the service is alive or not.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>
        /// A task wrapped boolean indicating the live status.
        /// </returns>
        System.Threading.Tasks.Task<bool> IsLiveAsync(System.Threading.CancellationToken token);

        /// <summary>
        /// Implements a ready probe that determines if
        /// the service is ready or not.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>
        /// A task wrapped boolean indicating the ready status.
        /// </returns>
        System.Threading.Tasks.Task<bool> IsReadyAsync(System.Threading.CancellationToken token);

        /// <summary>
        /// The response header Retry-After value, 
        /// if set to zero there is no value.
        /// </summary>
        TimeSpan RetryAfter { get; }
    }
}
