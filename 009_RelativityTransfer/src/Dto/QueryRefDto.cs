using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class QueryRefDto
    {
        /// <summary>
        /// Gets or sets the condition to search on.
        /// </summary>
        [JsonProperty(PropertyName = "Condition")]
        public string Condition { get; set; }

        /// <summary>
        /// Gets or sets the fields to return.
        /// </summary>
        [JsonProperty(PropertyName = "Fields", NullValueHandling = NullValueHandling.Ignore)]
        public List<string> Fields { get; set; }
    }
}
