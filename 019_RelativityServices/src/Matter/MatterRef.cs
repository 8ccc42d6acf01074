/*
 * Identifies a matter by ArtifactID and Name, both mapped to 'ExtendedMatter' through DataLocation
 * attributes; the int constructor sets only ArtifactID, leaving Name null.
 */
namespace Relativity.Services.Matter
{
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	public class MatterRef
	{
		public MatterRef()
		{
		}

		public MatterRef(int artifactID)
		{
			this.ArtifactID = artifactID;
		}

		[DataLocation("ExtendedMatter", "ArtifactID", "ArtifactID", FieldType.WholeNumber, 6)]
		public int ArtifactID { get; set; }

		[DataLocation("ExtendedMatter", "Name", "Name", FieldType.FixedLengthText, 6)]
		public string Name { get; set; }
	}
}
