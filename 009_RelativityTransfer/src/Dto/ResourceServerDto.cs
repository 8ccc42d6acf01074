/*
 * Carries a resource server's JSON fields; with opt-in serialization only the three attributed
 * properties are read or written.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class ResourceServerDto
    {
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        /// <summary>
        /// When null, ServerType is left out of the serialized output.
        /// </summary>
        [JsonProperty(PropertyName = "ServerType", NullValueHandling = NullValueHandling.Ignore)]
        public ResourceServerTypeRefDto ServerType { get; set; }
    }
}
