using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// A reference to an artifact by its identifier, serialized as { "ArtifactID": id }.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class ArtifactRefDto<T>
    {
        public ArtifactRefDto(T artifactId)
        {
            ArtifactId = artifactId;
        }

        [JsonProperty(PropertyName = "ArtifactID")]
        public T ArtifactId { get; set; }
    }
}
