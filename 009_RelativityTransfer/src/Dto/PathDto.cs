/*
 * Wraps a single path under a lowercase "path" key; a new instance starts with a null path.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class PathDto
    {
        public PathDto()
        {
            Initialize();
        }

        [JsonProperty(PropertyName = "path")]
        public string Path { get; set; }

        private void Initialize()
        {
            Path = null;
        }
    }
}
