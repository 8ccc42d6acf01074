namespace Relativity.Transfer
{
    using System.Threading.Tasks;
    /// <summary>
    /// Creates batch transfer files.
    /// </summary>
    public interface IBatchSerializer
    {
        /// <summary>
        /// Adds a path to the future batch file.
        /// </summary>
        /// <param name="path">The path information for transfer.</param>
        void AddTransferPath(TransferPath path);

        /// <summary>
        /// Creates batch files using pool of transfer paths based on the set configuration of the serializer.
        /// </summary>
        /// <returns>Returns a batch serialization result with information about all created files.</returns>
        Task<SerializedPathsResult> CreateBatchAsync();
    }
}
