/*
 * Maps a workspace record whose JSON keys are spaced, readable names such as "Case Artifact ID"
 * onto typed properties.
 */
using System;

using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <inheritdoc cref="Workspace"/>
    [JsonObject(MemberSerialization.OptIn)]
    internal class WorkspaceDto
    {
        /// <summary>
        /// Only DefaultFileLocation carries the null-ignore setting, so among the properties nulled
        /// here it alone is omitted from output while unset.
        /// </summary>
        public WorkspaceDto()
        {
            ArtifactId = 0;
            DefaultFileLocation = null;
            DownloadHandlerUrl = null;
            Name = null;
        }

        [JsonProperty(PropertyName = "Case Artifact ID")]
        public int ArtifactId { get; set; }

        /// <summary>
        /// The property is still bound to its JSON key, so deserialization keeps filling it despite
        /// the Obsolete marking.
        /// </summary>
        [JsonProperty(PropertyName = "Download Handler Application Path")]
        [Obsolete("WebAPI support will be removed in upcoming releases. In order to communicate with Relativity use Kepler Services. For more information, see KeplerServiceBase class.")]
        public string DownloadHandlerUrl { get; set; }

        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        /// <inheritdoc cref="Workspace.DefaultFileLocation"/>
        [JsonProperty(PropertyName = "Default File Location", NullValueHandling = NullValueHandling.Ignore)]
        public string DefaultFileLocation { get; set; }
    }
}
