/*
 * Names one server type by artifact ID, name, system identifier and URL, through the data-contract
 * interfaces.
 */
using Relativity.Services.Objects.DataContracts;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class ServerTypeResponse : IHasArtifactID, IHasIdentifyingInformation, IHasName
	{
		public int ArtifactID { get; set; }

		public string Name { get; set; }
		public string SystemArtifactIdentifier { get; set; }
		public string Url { get; set; }
	}
}
