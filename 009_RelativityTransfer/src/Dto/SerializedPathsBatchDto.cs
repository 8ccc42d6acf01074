namespace Relativity.Transfer.Dto
{
    using System.Collections.Generic;

    using Newtonsoft.Json;

    /// <summary>
    /// IsReference is off, so each batch is written as plain JSON with no $id or $ref entries.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn, IsReference = false)]
    internal class SerializedPathsBatchDto
    {
        #region Constructors

        /// <summary>
        /// Paths starts as an empty list so callers can add to it without a null check.
        /// </summary>
        public SerializedPathsBatchDto()
        {
            BatchNumber = 0;
            // A new batch is marked as holding local paths unless the caller says otherwise.
            LocalPaths = true;
            MinSourcePathId = 0;
            MaxSourcePathId = 0;
            TotalBatchCount = 0;
            TotalByteCount = 0;
            TotalDirectoryCount = 0;
            TotalFileCount = 0;
            this.Paths = new List<TransferPathDto>();
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        ///     Gets or sets the batch number.
        /// </summary>
        [JsonProperty(PropertyName = "batch-number")]
        public int BatchNumber { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether the target path is local.
        /// </summary>
        [JsonProperty(PropertyName = "local-paths")]
        public bool LocalPaths { get; set; }

        /// <summary>
        ///     Gets or sets the minimum source path ID.
        /// </summary>
        [JsonProperty(PropertyName = "min-source-path-id")]
        public long MinSourcePathId { get; set; }

        /// <summary>
        ///     Gets or sets the maximum source path ID.
        /// </summary>
        [JsonProperty(PropertyName = "max-source-path-id")]
        public long MaxSourcePathId { get; set; }

        /// <summary>
        ///     Gets or sets the collection of paths.
        /// </summary>
        [JsonProperty(PropertyName = "paths")]
        public List<TransferPathDto> Paths { get; set; }

        /// <summary>
        ///     Gets or sets the total number of batches.
        /// </summary>
        [JsonProperty(PropertyName = "total-batch-count")]
        public int TotalBatchCount { get; set; }

        /// <summary>
        ///     Gets or sets the total number of bytes.
        /// </summary>
        [JsonProperty(PropertyName = "total-byte-count")]
        public long TotalByteCount { get; set; }

        /// <summary>
        ///     Gets or sets the total number of directories.
        /// </summary>
        [JsonProperty(PropertyName = "total-directory-count")]
        public long TotalDirectoryCount { get; set; }

        /// <summary>
        ///     Gets or sets the total number of files.
        /// </summary>
        [JsonProperty(PropertyName = "total-file-count")]
        public long TotalFileCount { get; set; }

        #endregion Properties
    }
}
