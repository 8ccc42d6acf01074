/*
 * Holds path wrappers under the "paths" key, and the constructor creates an empty list so callers
 * can add to it without a null check.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class PathsDto
    {
        public PathsDto()
        {
            Initialize();
        }

        [JsonProperty(PropertyName = "paths")]
        public List<PathDto> Paths { get; set; }

        private void Initialize()
        {
            Paths = new List<PathDto>();
        }
    }
}
