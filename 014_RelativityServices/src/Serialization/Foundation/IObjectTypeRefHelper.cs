namespace Relativity.Services.Serialization.Foundation
{
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Deserializes object type references.
	/// </summary>
	public interface IObjectTypeRefHelper
	{
		/// <summary>
		/// Deserializes an object type reference.
		/// </summary>
		/// <param name="objectTypeRef">The value to deserialize.</param>
		/// <returns>The object type reference.</returns>
		ObjectTypeRef DeserializeObjectTypeRef(object objectTypeRef);
	}
}
