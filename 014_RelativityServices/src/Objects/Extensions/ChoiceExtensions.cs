namespace Relativity.Services.Objects.Extensions
{
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Extension methods for the Relativity.Services.Objects.DataContracts.Choice class.
	/// </summary>
	public static class ChoiceExtensions
	{
		/// <summary>
		/// Creates a ref object from the given choice.
		/// </summary>
		/// <param name="choice">The choice to be converted to the ChoiceRef object.</param>
		/// <returns>The ref object created from the given choice.</returns>
		public static ChoiceRef ToRef(this Choice choice)
		{
			// Only the first guid of the choice is carried over. A choice with an empty or null
			// Guids list gives a ref with a null Guid, so it is identified by ArtifactID alone.
			return new ChoiceRef
			{
				ArtifactID = choice.ArtifactID,
				Guid = choice.Guids.GetOptionalGuid(),
			};
		}
	}
}
