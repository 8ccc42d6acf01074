using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// A request that names one artifact: { "artifactId": id }.
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    internal class OnlyArtifactIdDto<T>
    {
        public OnlyArtifactIdDto(T artifactId)
        {
            ArtifactId = artifactId;
        }

        [JsonProperty(PropertyName = "artifactId")]
        public T ArtifactId { get; set; }
    }
}
