using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// Only members marked JsonProperty are serialized; the JSON name "ArtifactID" differs in case
    /// from the property.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    [SuppressMessage("Major Code Smell", "S1104:Fields should not have public accessibility", Justification = "It is just DTO.")]
    internal class CredentialTypeRefDto
    {
        /// <summary>
        /// Gets or sets the artifact id of the credential type.
        /// </summary>
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        /// <summary>
        /// Gets or sets the human-readable name of the credential type.
        /// </summary>
        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }
    }
}
