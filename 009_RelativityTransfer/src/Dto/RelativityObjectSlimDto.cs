/*
 * Represents one object in a compact result as an artifact id plus an untyped list of values,
 * which the constructor starts empty.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class RelativityObjectSlimDto
    {
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactID { get; set; }

        [JsonProperty(PropertyName = "Values")]
        public List<object> Values { get; set; }

        public RelativityObjectSlimDto()
        {
            Values = new List<object>();
        }
    }
}
