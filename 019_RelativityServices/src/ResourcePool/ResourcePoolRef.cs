/*
 * Identifies a resource pool by ArtifactID, which its attribute marks as the key field of
 * 'ExtendedResourceGroup', plus Name and an optional IsVisible flag.
 */
namespace Relativity.Services.ResourcePool
{
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	public class ResourcePoolRef
	{
		public ResourcePoolRef()
		{
		}

		public ResourcePoolRef(int artifactID)
		{
			this.ArtifactID = artifactID;
		}

		[DataLocation("ExtendedResourceGroup", "ArtifactID", "ArtifactID", FieldType.WholeNumber, KeyField = true, ArtifactTypeTableName = "ExtendedResourceGroup")]
		public int ArtifactID { get; set; }

		[DataLocation("ExtendedResourceGroup", "Name", "Name", FieldType.FixedLengthText)]
		public string Name { get; set; }

		/// <summary>
		/// Nullable, so an unset visibility reads as null rather than false; this attribute also
		/// passes 32.
		/// </summary>
		[DataLocation("ExtendedResourceGroup", "IsVisible", "IsVisible", FieldType.YesNo, 32)]
		public bool? IsVisible { get; set; }
	}
}
