namespace Relativity.Services.Serialization
{
	using Relativity.Services.Files;

	/// <summary>
	/// Deserializes file references.
	/// </summary>
	public interface IFileRefHelper
	{
		/// <summary>
		/// Deserializes a file reference.
		/// </summary>
		/// <param name="value">The value to deserialize.</param>
		/// <returns>The file reference.</returns>
		FileRef DeserializeFileRef(object value);
	}
}
