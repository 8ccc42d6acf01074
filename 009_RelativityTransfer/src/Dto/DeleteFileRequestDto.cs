using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// Request body for deleting file-share items.
    /// </summary>
    internal class DeleteFileRequestDto
    {
        /// <summary>
        /// Gets or sets the source paths.
        /// </summary>
        [JsonProperty(PropertyName = "SourcePaths")]
        public IEnumerable<FileOperationSourcePath> SourcePaths { get; set; }

        /// <summary>
        /// Gets or sets the unique identifier of the caller that identifies and groups multiple requests together.
        /// </summary>
        [JsonProperty(PropertyName = "CorrelationId")]
        public Guid CorrelationId { get; set; }

        /// <summary>
        /// Gets or sets the source fileshare Id.
        /// </summary>
        [JsonProperty(PropertyName = "SourceFileshareId")]
        public int SourceFileshareId { get; set; }

        /// <summary>
        /// Get-only with no setter or constructor here, so it always serializes as null.
        /// </summary>
        [JsonProperty(PropertyName = "DestinationPath")]
        public string DestinationPath { get; }

        /// <summary>
        /// Get-only with no setter or constructor here, so it always serializes as 0.
        /// </summary>
        [JsonProperty(PropertyName = "DestinationFileshareId")]
        public int DestinationFileshareId { get; }
    }
}
