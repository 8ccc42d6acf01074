/*
 * A minimal artifact reference, an ID and a name, nested under the ServerType key of the server
 * DTOs.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class ResourceServerTypeRefDto
    {
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }
    }
}
