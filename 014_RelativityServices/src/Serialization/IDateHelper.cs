namespace Relativity.Services.Serialization
{
	using System;

	/// <summary>
	/// Deserializes dates.
	/// </summary>
	public interface IDateHelper
	{
		/// <summary>
		/// Deserializes a date.
		/// </summary>
		/// <param name="dateObject">The value to deserialize.</param>
		/// <returns>The date.</returns>
		DateTime DeserializeDate(object dateObject);

		/// <summary>
		/// Checks whether the value is a valid date.
		/// </summary>
		/// <param name="dateObject">The value to check.</param>
		/// <returns>Whether the value is a valid date.</returns>
		bool IsValidDate(object dateObject);
	}
}
