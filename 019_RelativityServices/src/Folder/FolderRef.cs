/*
 * Refers to a folder by artifact ID and name, each mapped to the matching column of a Folder
 * source; Folder and FolderPath extend it.
 */
namespace Relativity.Services.Folder
{
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	[PDVMagic]
	public class FolderRef
	{
		public FolderRef()
		{
		}

		public FolderRef(int artifactID)
		{
			ArtifactID = artifactID;
		}

		[DataLocation("Folder", "ArtifactID", "ArtifactID", FieldType.WholeNumber, 9, "", "", "", "ArtifactID")]
		public int ArtifactID { get; set; }

		[DataLocation("Folder", "Name", "Name", FieldType.FixedLengthText, 9, "", "", "", "Name")]
		public string Name { get; set; }
	}
}
