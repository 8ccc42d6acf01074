using System.Threading.Tasks;

namespace Relativity.Transfer
{
    using System.Threading;

    /// <summary>
    /// Interface for enumerating paths into batch files or in-memory collections.
    /// </summary>
    [System.Obsolete("This enumeration support will be removed in next release. In order to perform file enumeration use EnumerationBuilder and IEnumerationOrchestrator")]
    public interface IPathEnumerator
    {
        /// <summary>
        /// Serializes the source path into a batch file.
        /// </summary>
        /// <param name="batchDirectory">
        /// The local patha to the target directory. Paths will also be written to this file.
        /// </param>
        /// <param name="context">
        /// The context containing the source path to transfer.
        /// </param>
        /// <returns>
        /// The serialized paths information.
        /// </returns>
        Task<SerializedPathsResult> SerializeAsync(string batchDirectory, PathEnumeratorContext context);

        /// <summary>
        /// Serializes the source path into a batch file.
        /// </summary>
        /// <param name="batchDirectory">
        /// The local patha to the target directory. Paths will also be written to this file.
        /// </param>
        /// <param name="context">
        /// The context containing the source path to transfer.
        /// </param>
        /// <param name="token">
        /// Cancellation token for operation cancel.
        /// </param>
        /// <returns>
        /// The serialized paths information.
        /// </returns>
        Task<SerializedPathsResult> SerializeAsync(string batchDirectory, PathEnumeratorContext context, CancellationToken token);

        /// <summary>
        /// Enumerates paths into an in-memory collection of paths that can be retrieved.
        /// </summary>
        /// <param name="context">
        /// The context containing the source path to transfer.
        /// </param>
        /// <returns>
        /// The serialized paths information.
        /// </returns>
        Task<EnumeratedPathsResult> EnumerateAsync(PathEnumeratorContext context);

        /// <summary>
        /// Enumerates paths into an in-memory collection of paths that can be retrieved.
        /// </summary>
        /// <param name="context">
        /// The context containing the source path to transfer.
        /// </param>
        /// <param name="token">
        /// Cancellation token for canceling operation.
        /// </param>
        /// <returns>
        /// The serialized paths information.
        /// </returns>
        Task<EnumeratedPathsResult> EnumerateAsync(PathEnumeratorContext context, CancellationToken token);
    }
}
