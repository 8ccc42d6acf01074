/*
 * Holds a compact query result with a total count, a list of objects and a list of fields; the
 * constructor starts both lists empty rather than null.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class QueryResultSlimDto
    {
        [JsonProperty(PropertyName = "TotalCount")]
        public int TotalCount { get; set; }

        [JsonProperty(PropertyName = "Objects")]
        public List<RelativityObjectSlimDto> Objects { get; set; }

        [JsonProperty(PropertyName = "Fields")]
        public List<FieldDto> Fields { get; set; }

        public QueryResultSlimDto()
        {
            Objects = new List<RelativityObjectSlimDto>();
            Fields = new List<FieldDto>();
        }
    }
}
