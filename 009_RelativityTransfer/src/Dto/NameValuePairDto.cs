/*
 * Serializes one name and an untyped value under lowercase keys; the constructor resets both to
 * null, and only these two marked properties are written.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn)]
    internal class NameValuePairDto
    {
        public NameValuePairDto()
        {
            Initialize();
        }

        [JsonProperty(PropertyName = "name")]
        public string Name { get; set; }

        [JsonProperty(PropertyName = "value")]
        public object Value { get; set; }

        private void Initialize()
        {
            Name = null;
            Value = null;
        }
    }
}
