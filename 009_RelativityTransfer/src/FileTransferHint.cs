namespace Relativity.Transfer
{
    /// <summary>
    ///     The transfer type to use.
    /// </summary>
    public enum FileTransferHint
    {
        /// <summary>
        ///     Native files.
        /// </summary>
        Natives = 0,

        /// <summary>
        ///     Bulk load files.
        /// </summary>
        BulkLoad = 1,
    }
}
