/*
 * Carries a resource server type's JSON fields under the same ArtifactID and Name keys, with a
 * nested type reference.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class ResourceServerTypeDto
    {
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        /// <summary>
        /// When null, this is left out of the serialized output.
        /// </summary>
        [JsonProperty(PropertyName = "ServerType", NullValueHandling = NullValueHandling.Ignore)]
        public ResourceServerTypeRefDto ServerType { get; set; }
    }
}
