/*
 * Wraps one returned artifact of type T with a success flag, a message and warnings. A new
 * instance reports failure with an empty message and an empty warning list, and a null Artifact is
 * left out of the JSON.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    public class QueryResultDto<T> where T : class
    {
        public QueryResultDto()
        {
            Artifact = default(T);
            Message = string.Empty;
            Success = false;
            WarningMessages = new List<string>();
        }

        [JsonProperty(PropertyName = "Artifact", NullValueHandling = NullValueHandling.Ignore)]
        public T Artifact { get; set; }

        [JsonProperty(PropertyName = "Message")]
        public string Message { get; set; }

        [JsonProperty(PropertyName = "Success")]
        public bool Success { get; set; }

        [JsonProperty(PropertyName = "WarningMessages", NullValueHandling = NullValueHandling.Ignore)]
        public List<string> WarningMessages { get; set; }
    }
}
