namespace Relativity.Services.Objects.Extensions
{
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Extension methods for the <see cref="Layout"/> class.
	/// </summary>
	public static class LayoutExtensions
	{
		/// <summary>
		/// Creates a ref object from the given layout.
		/// </summary>
		/// <param name="layout">The layout to be converted to the LayoutRef object.</param>
		/// <returns>The ref object created from the given layout.</returns>
		public static LayoutRef ToRef(this Layout layout)
		{
			// Only the first guid is carried over. A layout with no guids gives a null Guid,
			// leaving ArtifactID as the only identifier.
			return new LayoutRef
			{
				ArtifactID = layout.ArtifactID,
				Guid = layout.Guids.GetOptionalGuid(),
			};
		}
	}
}
