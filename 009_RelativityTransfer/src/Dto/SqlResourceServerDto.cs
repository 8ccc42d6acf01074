/*
 * Holds a SQL resource server as JSON, adding a BCP path and a version to the fields the other
 * server DTOs carry. There is no JsonObject attribute, so Json.NET serializes every public
 * property by default. The JsonProperty attributes here only rename keys and set null handling.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <inheritdoc cref="ResourceServer"/>
    internal class SqlResourceServerDto
    {
        #region Constructors

        /// <inheritdoc />
        public SqlResourceServerDto()
        {
            // The constructor sets zero and nulls explicitly. Because BcpPath and ServerType carry
            // NullValueHandling.Ignore, leaving them null here drops them from the serialized
            // output.
            ArtifactId = 0;
            BcpPath = null;
            Name = null;
            ServerType = null;
            Version = null;
        }

        #endregion Constructors

        #region Properties

        /// <inheritdoc cref="ResourceServer.ArtifactId"/>
        [JsonProperty(PropertyName = "ArtifactID")]
        public int ArtifactId { get; set; }

        /// <inheritdoc cref="ResourceServer.BcpPath"/>
        [JsonProperty(PropertyName = "BCPPath", NullValueHandling = NullValueHandling.Ignore)]
        public string BcpPath { get; set; }

        /// <inheritdoc cref="ResourceServer.Name"/>
        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        /// <inheritdoc cref="ResourceServer.ServerType"/>
        [JsonProperty(PropertyName = "ServerType", NullValueHandling = NullValueHandling.Ignore)]
        public ResourceServerTypeRefDto ServerType { get; set; }

        /// <inheritdoc cref="ResourceServer.Version"/>
        [JsonProperty(PropertyName = "Version")]
        public string Version { get; set; }

        #endregion Properties
    }
}
