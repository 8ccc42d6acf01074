namespace Relativity.Services.Serialization
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;

	using Relativity.Kepler.Serialization;

	/// <summary>
	/// Copies a loosely typed field reference from a request body into the FieldRef of a Query
	/// or Sort, accepting each key in capitalised or lower-case spelling (the capitalised wins).
	/// </summary>
	public static class FieldRefHelper
	{
		public static void SetFieldRef(ExpandoObject expando, Field.FieldRef fieldRef, string fieldName)
		{
			TransformHelpers.DoesOneOfTheseKeysExist(expando, new List<String>() { "ArtifactID", "Guids", "ViewFieldID", "Name", "artifactID", "guids", "viewFieldID", "name" }, true);
			IDictionary<string, object> values = expando;
			object value;

			if (TryGet(values, "ArtifactID", out value))
			{
				fieldRef.ArtifactID = value.ObjectAsLongToInt($"{fieldName}.ArtifactID");
			}

			if (TryGet(values, "ViewFieldID", out value))
			{
				fieldRef.ViewFieldID = value.ObjectAsLongToInt($"{fieldName}.ViewFieldID");
			}

			if (TryGet(values, "Guids", out value))
			{
				fieldRef.Guids = TransformHelpers.ObjectAsListObjectToListGuid(value, $"{fieldName}.Guids");
			}

			if (TryGet(values, "Name", out value))
			{
				fieldRef.Name = value as string;
			}
		}

		/// <summary>
		/// Reads the capitalised key, else the key with a lower-case first letter.
		/// </summary>
		internal static bool TryGet(IDictionary<string, object> values, string key, out object value)
		{
			return values.TryGetValue(key, out value) || values.TryGetValue(char.ToLowerInvariant(key[0]) + key.Substring(1), out value);
		}
	}
}
