/*
 * Reads typed settings from a string-keyed dictionary of objects. Every getter calls GetValue,
 * which throws on a null dictionary and turns a missing key into null; a null value then gives
 * back the caller's default. A value that already has the requested type is returned as it is. Any
 * other value is parsed from its text, using the invariant culture where the call names one, and a
 * failed parse also gives the default.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;

	/// <summary>
	/// Typed reads from a settings dictionary: a missing key or a null value gives the default;
	/// a value of another type is converted from its text.
	/// </summary>
	public static class DictionaryExtensions
	{
		public static string GetStringValue(this IDictionary<string, object> dictionary, string key, string defaultValue)
		{
			object value = GetValue(dictionary, key);
			// Any value that is present becomes text, so only a missing key or a null value gives
			// the default; for example, 1.5 gives "1.5".
			return value == null ? defaultValue : Convert.ToString(value, CultureInfo.InvariantCulture);
		}

		public static bool GetBooleanValue(this IDictionary<string, object> dictionary, string key, bool defaultValue)
		{
			object value = GetValue(dictionary, key);
			if (value is bool b)
			{
				return b;
			}

			// bool.TryParse takes only "true" or "false" in any letter case, so text such as "1"
			// or "yes" gives the default.
			return value != null && bool.TryParse(value.ToString(), out bool parsed) ? parsed : defaultValue;
		}

		public static int GetInt32Value(this IDictionary<string, object> dictionary, string key, int defaultValue)
		{
			object value = GetValue(dictionary, key);
			if (value is int i)
			{
				return i;
			}

			// NumberStyles.Integer allows a sign and surrounding spaces but no decimal point, so
			// the text "3.0" or a number outside the int range gives the default.
			return value != null && int.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, out int parsed) ? parsed : defaultValue;
		}

		public static double GetDoubleValue(this IDictionary<string, object> dictionary, string key, double defaultValue)
		{
			object value = GetValue(dictionary, key);
			if (value is double d)
			{
				return d;
			}

			return value != null && double.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, out double parsed) ? parsed : defaultValue;
		}

		public static Guid? GetNullableGuidValue(this IDictionary<string, object> dictionary, string key, Guid? defaultValue)
		{
			object value = GetValue(dictionary, key);
			if (value is Guid g)
			{
				return g;
			}

			return value != null && Guid.TryParse(value.ToString(), out Guid parsed) ? parsed : defaultValue;
		}

		public static Uri GetUriValue(this IDictionary<string, object> dictionary, string key, Uri defaultValue)
		{
			object value = GetValue(dictionary, key);
			if (value is Uri uri)
			{
				return uri;
			}

			return value != null && Uri.TryCreate(value.ToString(), UriKind.Absolute, out Uri parsed) ? parsed : defaultValue;
		}

		public static T GetEnumValue<T>(this IDictionary<string, object> dictionary, string key, T defaultValue)
			where T : struct
		{
			object value = GetValue(dictionary, key);
			if (value is T t)
			{
				return t;
			}

			if (value == null)
			{
				return defaultValue;
			}

			// An int or long maps to the enum by its number, even when no member has that value.
			if (value is int || value is long)
			{
				return (T)Enum.ToObject(typeof(T), value);
			}

			return Enum.TryParse(value.ToString(), true, out T parsed) ? parsed : defaultValue;
		}

		/// <summary>
		/// Tells whether two dictionaries hold the same keys with equal values.
		/// </summary>
		public static bool IsEqual(IDictionary<string, object> x, IDictionary<string, object> y)
		{
			if (ReferenceEquals(x, y))
			{
				return true;
			}

			if (x == null || y == null || x.Count != y.Count)
			{
				return false;
			}

			// Because the counts are equal and every key of x is found in y, the key sets match.
			// Values are compared with object.Equals, so a boxed 1 and a boxed 1L differ.
			return x.All(pair => y.TryGetValue(pair.Key, out object value) && Equals(pair.Value, value));
		}

		private static object GetValue(IDictionary<string, object> dictionary, string key)
		{
			if (dictionary == null)
			{
				throw new ArgumentNullException(nameof(dictionary));
			}

			return dictionary.TryGetValue(key, out object value) ? value : null;
		}
	}
}
