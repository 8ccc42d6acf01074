/*
 * Refers to a client by artifact ID and name, each mapped by a DataLocation attribute to the
 * same-named ExtendedClient column; Client builds on it.
 */
namespace Relativity.Services.Client
{
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	public class ClientRef
	{
		public ClientRef()
		{
		}

		public ClientRef(int artifactID)
		{
			this.ArtifactID = artifactID;
		}

		[DataLocation("ExtendedClient", "ArtifactID", "ArtifactID", FieldType.WholeNumber, 5, "", "", "", "ArtifactID")]
		public int ArtifactID { get; set; }

		[DataLocation("ExtendedClient", "Name", "Name", FieldType.FixedLengthText, 5, "", "", "", "Name")]
		public string Name { get; set; }
	}
}
