/*
 * Holds one instance setting as exchanged in JSON: an artifact id plus descriptive and value
 * strings. Each string property is omitted from the output when null, while ArtifactId, an int,
 * has no null to skip.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    internal class InstanceSettingDto
    {
        /// <summary>
        /// Sets every property to its default, so a new instance writes only the artifact id 0
        /// until values are assigned.
        /// </summary>
        public InstanceSettingDto()
        {
            ArtifactId = 0;
            Description = null;
            InitialValue = null;
            Machine = null;
            Name = null;
            Section = null;
            Value = null;
        }

        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        [JsonProperty(PropertyName = "Description", NullValueHandling = NullValueHandling.Ignore)]
        public string Description { get; set; }

        [JsonProperty(PropertyName = "InitialValue", NullValueHandling = NullValueHandling.Ignore)]
        public string InitialValue { get; set; }

        [JsonProperty(PropertyName = "Machine", NullValueHandling = NullValueHandling.Ignore)]
        public string Machine { get; set; }

        [JsonProperty(PropertyName = "Name", NullValueHandling = NullValueHandling.Ignore)]
        public string Name { get; set; }

        [JsonProperty(PropertyName = "Section", NullValueHandling = NullValueHandling.Ignore)]
        public string Section { get; set; }

        [JsonProperty(PropertyName = "Value", NullValueHandling = NullValueHandling.Ignore)]
        public string Value { get; set; }
    }
}
