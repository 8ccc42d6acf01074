namespace Relativity.Services.Serialization
{
	using Relativity.Services.User;

	/// <summary>
	/// Deserializes user references.
	/// </summary>
	public interface IUserRefHelper
	{
		/// <summary>
		/// Deserializes a user reference.
		/// </summary>
		/// <param name="value">The value to deserialize.</param>
		/// <returns>The user reference.</returns>
		UserRef DeserializeUserRef(object value);
	}
}
