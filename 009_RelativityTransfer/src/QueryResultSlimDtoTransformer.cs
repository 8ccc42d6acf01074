/*
 * Builds an object of type T from one query row whose values line up by index with a list of field
 * descriptions. Each property of T carrying a JSON property name is matched to the first field
 * with that exact, case-sensitive name. The value at that field's index is paired with the name,
 * and the pairs are serialized to JSON and then deserialized into T. Properties without the
 * attribute, or whose name matches no field, stay at their defaults.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using Relativity.Transfer.Dto;

namespace Relativity.Transfer 
{
	internal static class QueryResultSlimDtoTransformer
	{
		public static T Transform<T>(RelativityObjectSlimDto source, List<FieldDto> fields)
		{
			if (source == null || !source.Values.Any())
			{
				throw new ArgumentException("Source list cannot be empty");
			}

			if (fields == null || !fields.Any())
			{
				throw new ArgumentException("Fields list cannot be empty");
			}

			if (source.Values.Count != fields.Count)
			{
				throw new ArgumentException("Number of fields has to be equal to number of values");
			}

			// The attribute type is looked up by name from a loaded assembly rather than taken
			// from a typeof expression.
			Type attributeType = Assembly.Load("Newtonsoft.Json, Version=6.0.0.0, Culture=neutral, PublicKeyToken=30ad4fe6b2a6aeed")
										 .GetType("Newtonsoft.Json.JsonPropertyAttribute");

			var resultAttributes = typeof(T).GetProperties()
									   .Select(property => property.GetCustomAttribute(attributeType, false))
									   .OfType<Attribute>();
			IEnumerable<string> fieldNames = Enumerable.Empty<string>();
			if (resultAttributes.Any())
			{
				// A property whose attribute has no PropertyName yields null, which matches no
				// field and is dropped.
				fieldNames = resultAttributes.Select(x => ((JsonPropertyAttribute)x).PropertyName);
			}

			// Names with no matching field are removed from fieldNames first, so Zip pairs
			// each name with its own value.
			fieldNames = fieldNames.Where(name => fields.FindIndex(dto => dto.Name.Equals(name)) != -1).ToList();
			IEnumerable<object> fieldValues = fieldNames.Select(name => fields.FindIndex(dto => dto.Name.Equals(name)))
														.Where(index => index != -1)
														.Select(idx => source.Values[idx]);

			// For fields [Id, Name] with values [5, "a"] and one property named Name, this
			// produces {"Name":"a"}. Two properties with the same name make ToDictionary throw.
			string serializedResult = JsonConvert.SerializeObject(fieldNames.Zip(fieldValues, (name, value) => new KeyValuePair<string, object>(name, value))
																			.ToDictionary(pair => pair.Key, pair => pair.Value));

			try
			{
				return JsonConvert.DeserializeObject<T>(serializedResult);
			}
			catch (Exception ex)
			{
				throw new InvalidOperationException("Could not transform source into object of type: " + typeof(T).Name, ex);
			}
		}
	}
}
