/*
 * Pairs two credentials so one JSON object carries both, under the keys AsperaCredential and
 * AsperaNodeCredential.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal sealed class AsperaCredentialsDto
    {
        [JsonProperty(PropertyName = "AsperaCredential")]
        public CredentialDto TransferCredential { get; set; }
        
        [JsonProperty(PropertyName = "AsperaNodeCredential")]
        public CredentialDto NodeCredential { get; set; }
    }
}
