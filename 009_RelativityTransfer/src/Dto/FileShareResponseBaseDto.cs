using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// This class represents the Base Response.
    /// </summary>
    public class FileShareResponseBaseDto
    {
        /// <summary>
        /// Gets or sets the fileshare operation state.
        /// </summary>
        [JsonProperty(PropertyName = "State")]
        public FileShareOperationState State { get; set; }

        /// <summary>
        /// Gets or sets the error message.
        /// </summary>
        [JsonProperty(PropertyName = "Error")]
        public string Error { get; set; }

        /// <summary>
        /// Gets or sets the error code.
        /// </summary>
        [JsonProperty(PropertyName = "ErrorCode")]
        public FileShareOperationErrorCode ErrorCode { get; set; }
    }
}
