using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// Only members marked JsonProperty are serialized.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    [SuppressMessage("Major Code Smell", "S1104:Fields should not have public accessibility", Justification = "It is just DTO.")]
    internal class ResourcePoolDto
    {
        /// <summary>
        /// Gets or sets the artifact id of the resource pool.
        /// </summary>
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        /// <summary>
        /// Gets or sets the name of the resource pool.
        /// </summary>
        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }
    }
}
