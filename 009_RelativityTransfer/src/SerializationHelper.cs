using System;
using System.Globalization;
using Newtonsoft.Json;

namespace Relativity.Transfer
{
	/// <summary>
	/// Contains methods to deserialize and serialize objects.
	/// </summary>
	public static class SerializationHelper
	{
		/// <summary>
		/// Deserializes from date time.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns>System.Nullable{DateTime}.</returns>
		public static DateTime? DeserializeFromDateTime(string value)
		{
			try
			{
				// A null provider makes Parse use the current culture, so the same text can parse
				// differently, or fail, on machines with other regional settings.
				return string.IsNullOrEmpty(value)
					? (DateTime?)null
					: DateTime.Parse(value, (CultureInfo)null);
			}
			catch (Exception ex)
			{
				// Unparsable text yields null, like an empty value. Any other exception is
				// rethrown with its original stack.
				if (ex is ArgumentNullException || ex is ArgumentException || ex is FormatException)
					return (DateTime?)null;
				throw;
			}
		}

		/// <summary>
		/// Deserializes the value from the provided JSON string.
		/// </summary>
		/// <typeparam name="T">The Type to be deserialized.</typeparam>
		/// <param name="json">The JSON.</param>
		/// <returns>System.Object.</returns>
		public static T DeserializeFromJson<T>(string json)
		{
			// Null or empty JSON returns default(T) without calling Json.NET: null for reference
			// types, the zero value for value types.
			if (string.IsNullOrEmpty(json))
				return default(T);
			return JsonConvert.DeserializeObject<T>(json);
		}

		/// <summary>
		/// Serializes the provided object value to a JSON string..
		/// </summary>
		/// <param name="value">The value.</param>
		/// <typeparam name="T">The Type to be serialized.</typeparam>
		/// <returns>The JSON string.</returns>
		public static string SerializeToJson<T>(this T value)
		{
			return SerializationHelper.SerializeToJson(value, false);
		}

		/// <summary>
		/// Serializes the provided object value to a JSON string.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <param name="format">if set to <c>true</c> [format].</param>
		/// <typeparam name="T">The Type to be serialized.</typeparam>
		/// <returns>The JSON string.</returns>
		/// <exception cref="ArgumentNullException">value</exception>
		public static string SerializeToJson<T>(T value, bool format)
		{
			// For value types this only fires for a Nullable with no value.
			if (value == null)
				throw new ArgumentNullException(nameof(value));
			// Indented output adds line breaks and indentation; the data is the same.
			if (format)
				return JsonConvert.SerializeObject((object)value, Formatting.Indented);
			else
				return JsonConvert.SerializeObject((object)value);
		}
	}
}
