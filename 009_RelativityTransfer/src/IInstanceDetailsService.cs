namespace Relativity.Transfer
{
    using System;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    /// Provides instance details from Invariant. 
    /// </summary>
    /// <!-- Warning: do not make any breaking changes to this interface, as it is used by external developers -->
    public interface IInstanceDetailsService
    {
        /// <summary>
        /// Gets the version of Relativity.
        /// </summary>
        Task<Version> GetRelativityVersionAsync(CancellationToken token);
    }
}
