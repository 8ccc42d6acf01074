namespace Relativity.Services.Serialization
{
	using System.Collections.Generic;

	using Relativity.Services.Choice;

	/// <summary>
	/// Deserializes choice references.
	/// </summary>
	public interface IChoiceRefHelper
	{
		/// <summary>
		/// Deserializes a single choice reference.
		/// </summary>
		/// <param name="choiceObject">The value to deserialize.</param>
		/// <returns>The choice reference.</returns>
		ChoiceRef DeserializeChoiceRef(object choiceObject);

		/// <summary>
		/// Deserializes a collection of choice references.
		/// </summary>
		/// <param name="choiceListObjects">The values to deserialize.</param>
		/// <returns>The choice references.</returns>
		IEnumerable<ChoiceRef> DeserializeChoiceRefEnumerable(object choiceListObjects);
	}
}
