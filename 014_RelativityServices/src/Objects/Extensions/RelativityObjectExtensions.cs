namespace Relativity.Services.Objects.Extensions
{
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Extension methods for the Relativity.Services.Objects.DataContracts.RelativityObject class.
	/// </summary>
	public static class RelativityObjectExtensions
	{
		/// <summary>
		/// Creates a ref object from the given object.
		/// </summary>
		/// <param name="relativityObject">The object to be converted to the RelativityObjectRef object.</param>
		/// <returns>The ref object created from the given object.</returns>
		public static RelativityObjectRef ToRef(this RelativityObject relativityObject)
		{
			// The ref keeps only ArtifactID and the first guid. Name, parent and field values are
			// dropped, and no guids gives a null Guid.
			return new RelativityObjectRef
			{
				ArtifactID = relativityObject.ArtifactID,
				Guid = relativityObject.Guids.GetOptionalGuid(),
			};
		}
	}
}
