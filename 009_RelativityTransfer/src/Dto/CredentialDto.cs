using System.Collections.Generic;
using System.Diagnostics;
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
    internal class CredentialDto
    {
        /// <summary>
        /// Gets or sets the artifact id of the credential.
        /// </summary>
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        /// <summary>
        /// Gets or sets the credential name.
        /// </summary>
        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the dictionary containing the credential secure configuration.
        /// </summary>
        [JsonProperty(PropertyName = "SecretValues")]
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public Dictionary<string, string> SecretValues { get; set; }

        /// <summary>
        /// Gets or sets the credential type reference.
        /// </summary>
        [JsonProperty(PropertyName = "CredentialType")]
        public CredentialTypeRefDto CredentialType { get; set; }
    }
}
