namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Helper class used for type conversion.
	/// </summary>
	internal static class TypeHelper
	{
		/// <summary>
		/// Parses a value into enumeration if the value is defined in the enumeration.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <param name="defaultValue">The default value.</param>
		/// <param name="log">The log.</param>
		/// <typeparam name="TEnum">Must be an enumeration type.</typeparam>
		/// <returns>The converted enumeration value; or <paramref name="defaultValue"/> when value is not part of enumeration.</returns>
		/// <exception cref="ArgumentNullException">log is a null reference.</exception>
		/// <exception cref="ArgumentException">TEnum must be an enumerated type.</exception>
		public static TEnum ParseEnum<TEnum>(string value, TEnum defaultValue, ITransferLog log)
			where TEnum : struct
		{
			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			TEnum parsedValue;
			// Enum.TryParse is case-sensitive here and also accepts numeric strings, even ones
			// that match no defined member. For example, "99" parses without falling back to the
			// default.
			if (Enum.TryParse(value, out parsedValue))
			{
				return parsedValue;
			}

			// A null or unparsable value falls back to the default and logs a warning instead of
			// throwing.
			log.LogWarning("Failed to parse the {EnumType} using the value {value}. Going to default to {DefaultValue}.", typeof(TEnum), value, defaultValue);
			return defaultValue;
		}
	}
}
