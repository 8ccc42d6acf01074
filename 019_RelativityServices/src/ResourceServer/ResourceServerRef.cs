/*
 * Refers to a resource server by artifact ID and name; each property carries a DataLocation
 * attribute naming ExtendedResourceServer and the property's field type.
 */
namespace Relativity.Services.ResourceServer
{
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	public class ResourceServerRef
	{
		/// <summary>
		/// The parameterless constructor leaves ArtifactID at 0 and Name null.
		/// </summary>
		public ResourceServerRef()
		{
		}

		public ResourceServerRef(int artifactID)
		{
			this.ArtifactID = artifactID;
		}

		[DataLocation("ExtendedResourceServer", "ArtifactID", "ArtifactID", FieldType.WholeNumber, 32, "", "", "", "ArtifactID")]
		public int ArtifactID { get; set; }

		[DataLocation("ExtendedResourceServer", "Name", "Name", FieldType.FixedLengthText, 32, "", "", "", "Name")]
		public string Name { get; set; }
	}
}
