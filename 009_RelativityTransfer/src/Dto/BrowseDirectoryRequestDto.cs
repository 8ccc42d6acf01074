using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// Request body for browsing a file-share directory page by page.
    /// </summary>
    internal class BrowseDirectoryRequestDto
    {
        /// <summary>
        /// Gets or sets the fileshare Id.
        /// </summary>
        [JsonProperty(PropertyName = "FileshareId")]
        public int FileshareId { get; set; }

        /// <summary>
        /// Gets or sets the directory path.
        /// </summary>
        [JsonProperty(PropertyName = "Path")]
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the current page index.
        /// </summary>
        [JsonProperty(PropertyName = "Page")]
        public int Page { get; set; }

        /// <summary>
        /// Gets or sets the amount of paths returned on the page.
        /// </summary>
        [JsonProperty(PropertyName = "PageSize")]
        public int PageSize { get; set; }

        /// <summary>
        /// Gets or sets the maximum number of items.
        /// </summary>
        [JsonProperty(PropertyName = "MaxItems")]
        public int MaxItems { get; set; }
    }
}
