using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// Only members marked JsonProperty are serialized.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    [SuppressMessage("Major Code Smell", "S1104:Fields should not have public accessibility", Justification = "It is just DTO.")]
    internal class FieldDto
    {
        /// <summary>
        /// Gets or sets the artifact id of the field.
        /// </summary>
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactID { get; set; }

        /// <summary>
        /// Gets or sets the human-readable name of the field.
        /// </summary>
        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }
    }
}
