namespace Relativity.Services.Objects.Extensions
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;
	using System.Linq;
	using Relativity.Services.Objects.DataContracts;
	using Relativity.Services.Objects.Serialization;

	/// <summary>
	/// Extension methods for the <see cref="ExpandoObject"/> class.
	/// </summary>
	public static class ExpandoObjectExtensions
	{
		/// <summary>
		/// Searches an ExpandoObject for an individual property whose name matches the given key (ignoring case).
		/// </summary>
		/// <returns>
		/// The ExpandoObject dictionary key for the given property name that matches the given key (ignoring case).
		/// This method is useful for handling cases where the JSON property name (e.g., Name) doesn't match the ExpandoObject key (e.g., name).
		/// </returns>
		public static string FixCaseForKey(this ExpandoObject expando, string key)
		{
			// A null expando is treated as "no match" rather than an error, so GetPropertyWithKey
			// falls back to its default value.
			if (expando == null)
			{
				return null;
			}

			IEnumerable<string> keys = expando.Select(kvp => kvp.Key);

			// ExpandoObject keys are case-sensitive, so "Name" and "name" can both exist. In that
			// case the first key in enumeration order wins. A null key never matches and gives
			// null.
			return keys?.FirstOrDefault(k => k.Equals(key, StringComparison.InvariantCultureIgnoreCase));
		}

		/// <summary>
		/// Searches an ExpandoObject for a property whose name matches the given key and returns the value.
		/// </summary>
		/// <typeparam name="T"> The type of the property.</typeparam>
		/// <param name="expando">The property bag to search.</param>
		/// <param name="key">The key to search for.</param>
		/// <param name="defaultValue">The default value to return if no match is found.</param>
		/// <returns>The value for the given key in the ExpandoObject.</returns>
		public static T GetPropertyWithKey<T>(this ExpandoObject expando, string key, T defaultValue = default)
		{
			// The stored key is looked up first because the dictionary indexer below is
			// case-sensitive.
			string expandoKey = FixCaseForKey(expando, key);
			if (!string.IsNullOrEmpty(expandoKey))
			{
				// The cast throws InvalidCastException if the stored value is not a T. It throws
				// NullReferenceException if the value is null and T is a value type.
				return (T)((IDictionary<string, object>)expando)[expandoKey];
			}

			// An empty-string key is treated the same as a missing key, because of the
			// IsNullOrEmpty check above.
			return defaultValue;
		}

		/// <summary>
		/// Converts the given dynamic expando object into a FileObject.
		/// </summary>
		/// <param name="expando">The expando object to convert.</param>
		/// <returns>The specific type resulting from conversion of the given expando object.</returns>
		public static FileObject ToFileObject(this ExpandoObject expando)
		{
			// Conversion is handed to ExpandoObjectConverter, so its rules decide how property
			// names and types map onto FileObject.
			ExpandoObjectConverter converter = new ExpandoObjectConverter();
			return converter.ConvertToObject<FileObject>(expando);
		}
	}
}
