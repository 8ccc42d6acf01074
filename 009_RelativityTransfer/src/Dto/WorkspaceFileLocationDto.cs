using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
	/// <summary>
	/// Used to deserialize a File Locations transfer of a workspace.
	/// </summary>
	[JsonObject(MemberSerialization.OptIn)]
	internal class WorkspaceFileLocationDto
	{
		/// <summary>
		/// Opt-in serialization means only attributed members bind; the JSON key contains a space,
		/// so it must match "Artifact ID" exactly.
		/// </summary>
		[JsonProperty(PropertyName = "Artifact ID")]
		public int ArtifactId { get; set; }

		[JsonProperty(PropertyName = "Name")]
		public string Name { get; set; }
	}
}
