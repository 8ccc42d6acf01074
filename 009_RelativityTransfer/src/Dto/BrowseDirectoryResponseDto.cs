using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// This class represents the BrowseDirectory operation response.
    /// </summary>
    public class BrowseDirectoryResponseDto : FileShareResponseBaseDto
    {
        /// <summary>
        /// Gets or sets the items found.
        /// </summary>
        [JsonProperty(PropertyName = "Items")]
        public FileShareItem[] Items { get; set; }

        /// <summary>
        /// Gets or sets the total count of items.
        /// </summary>
        [JsonProperty(PropertyName = "TotalCount")]
        public int TotalCount { get; set; }
    }
}
