/*
 * Describes a resource server for JSON exchange; ServerType and UncPath are left out of the output
 * when null, while ArtifactId and Name carry no such setting.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    internal class FileShareResourceServerDto
    {
        /// <summary>
        /// Sets the defaults explicitly, so a fresh instance has id 0, a null name and no UNC path
        /// written.
        /// </summary>
        public FileShareResourceServerDto()
        {
            ArtifactId = 0;
            Name = null;
            UncPath = null;
        }

        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        [JsonProperty(PropertyName = "ServerType", NullValueHandling = NullValueHandling.Ignore)]
        public ResourceServerTypeRefDto ServerType { get; set; }

        [JsonProperty(PropertyName = "UNCPath", NullValueHandling = NullValueHandling.Ignore)]
        public string UncPath { get; set; }
    }
}
