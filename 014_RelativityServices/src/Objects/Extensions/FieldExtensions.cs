namespace Relativity.Services.Objects.Extensions
{
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Extension methods for the <see cref="Field"/> class.
	/// </summary>
	public static class FieldExtensions
	{
		/// <summary>
		/// Creates a reference to the given field.
		/// </summary>
		/// <param name="field">The field for which a reference will be created.</param>
		/// <returns>The reference created for the given field.</returns>
		public static FieldRef ToRef(this Field field)
		{
			// Only the first guid is copied, and an empty guid list gives a null Guid. Name and
			// ViewFieldID are copied as they are, so the ref can also be matched by name.
			return new FieldRef
			{
				ArtifactID = field.ArtifactID,
				Guid = field.Guids.GetOptionalGuid(),
				Name = field.Name,
				ViewFieldID = field.ViewFieldID,
			};
		}
	}
}
