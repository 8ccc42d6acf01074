using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using Relativity.Services.Exceptions;

namespace Relativity.Kepler.Serialization
{
	/*
   * This class is used by generated serializers.
   */
	public static class TransformHelpers
	{
		/// <summary>
		/// Accepts only a boxed long that fits in Int32. For example, 3000000000L throws, and so
		/// does a boxed int or null.
		/// </summary>
		public static int ObjectAsLongToInt(this object input, string propertyName)
		{
			int result;
			if (input is long)
			{
				// Round-trips through text. TryParse fails when the long is outside the Int32
				// range.
				bool success = Int32.TryParse(input.ToString(), out result);
				if (!success)
				{
					throw new ServiceSerializationException($"Parameter '{propertyName}' has an invalid value: '{input}'");
				}
			}
			else
			{
				throw new ServiceSerializationException($"Parameter '{propertyName}' has an invalid value: '{input?.ToString() ?? "null"}'");
			}

			return result;
		}

		/// <summary>
		/// Every item must parse as a Guid, or the whole call throws. Input other than
		/// List&lt;object&gt; throws as well.
		/// </summary>
		public static List<Guid> ObjectAsListObjectToListGuid(object input, string propertyName)
		{
			List<Guid> result = new List<Guid>();
			if (input is List<object>)
			{
				result = ((List<object>)input).ConvertAll(
					delegate (object o)
					{
						Guid value = StringToGuid(o.ToString());
						// StringToGuid signals a parse failure with Guid.Empty.
						if (value == Guid.Empty)
						{
							throw new ServiceSerializationException($"Parameter '{propertyName}' has an invalid value.  Expecting a collection of Guids.");
						}
						return value;
					});
			}
			else
			{
				throw new ServiceSerializationException($"Parameter '{propertyName}' has an invalid value.  Expecting a collection of Guids.");
			}
			return result;
		}

		/// <summary>
		/// Returns Guid.Empty instead of throwing when the text is not a Guid.
		/// </summary>
		private static Guid StringToGuid(string input)
		{
			Guid result;
			bool success = Guid.TryParse(input, out result);
			if (success)
			{
				return result;
			}
			return Guid.Empty;
		}

		/// <summary>
		/// An empty List&lt;object&gt; is returned unchanged. Any input that is not
		/// List&lt;object&gt; throws.
		/// </summary>
		public static object ObjectListToTypedList(object input, string propertyName)
		{
			object result = input;

			// UntypedJSON deserialization will convert everything to List<object>, List<string>, etc.
			// This method converts to the correct typed list:  List<Guid> , List<int> , List<Object> , List<string>
			if (input is List<object>)
			{
				List<object> jsonArray = input as List<object>;

				if (jsonArray.Any())
				{
					// JSON arrays are defined in the JSON spec as containing one element type 
					// e.g. ["foo",1] becomes invalid in strict JSON, this code enforces this part
					// of the spec
					Type firstType = jsonArray[0].GetType();
					if (firstType == typeof(string))
					{
						// Only the first string is probed. If it parses as a Guid, every item must
						// parse too. Otherwise the list is returned as is, without checking the
						// types of the other items.
						result = (StringToGuid(jsonArray[0].ToString()) != Guid.Empty) ? ObjectAsListObjectToListGuid(jsonArray, propertyName) : jsonArray;
					}
					else if (jsonArray.Find(item => item.GetType() != firstType) == null)
					{
						// all items are same type
						// there is no List<long> as a choice and we don't want to send a list of longs willy nilly
						if (firstType == typeof(long))
						{
							// Longs become List<int>. For example, [1, 2] gives List<int>, while
							// 4294967296 throws.
							result = jsonArray.ConvertAll(
								delegate (object x)
								{
									int resultInt;
									if (!Int32.TryParse(x.ToString(), out resultInt))
									{
										throw new ServiceSerializationException($"For Property '{propertyName}', '{x}' is not a valid value.");
									}
									return resultInt;
								});
						}
						else
						{
							// Other uniform types get a List<T> of that exact type, built by
							// reflection. For example, all doubles give List<double>.
							Type singleTyped = typeof(List<>).MakeGenericType(firstType);
							System.Collections.IList goodList = null;
							goodList = (System.Collections.IList)Activator.CreateInstance(singleTyped);
							foreach (var d in jsonArray)
							{
								// we have to do this because Guids (and eventually other types of similar complexity)
								// are odd items, typically they are serialized to arrays/objects/strings in JSON and because
								// they do not natively explode to actual Guid type when we receive them, they need
								// some additional help.
								if (firstType == typeof(Guid))
								{
									// Guid items are rebuilt from their text form.
									goodList.Add(new Guid(d.ToString()));
								}
								else
								{
									goodList.Add(d);
								}
							}
							result = goodList;
						}
					}
					else
					{
						// Mixed non-string element types are rejected.
						throw new ServiceSerializationException($"Invalid Value for Property '{propertyName}'.  Array values must be of a consistent type.");
					}
				}
			}
			else
			{
				// non-typed C# JSON array type
				throw new ServiceSerializationException($"Invalid Value for Property '{propertyName}'.  Expecting a collection.");
			}
			return result;
		}

		public static void CheckForRequiredKeys(ExpandoObject expando, List<String> requiredKeys)
		{
			// Keys are checked in list order, and the first missing one throws.
			foreach (String requiredKey in requiredKeys)
			{
				if (!((IDictionary<String, Object>)expando).ContainsKey(requiredKey))
				{
					throw new ServiceSerializationException($"'{requiredKey}' is missing.");
				}
			}
		}

		/// <summary>
		/// Stops at the first key found. A null expando counts as having no keys. With willThrow
		/// false, a miss returns false instead of throwing.
		/// </summary>
		public static bool DoesOneOfTheseKeysExist(ExpandoObject expando, List<String> requiredKeys, bool willThrow = true)
		{
			bool result = false;
			if (expando != default(ExpandoObject))
			{
				foreach (String requiredKey in requiredKeys)
				{
					if (((IDictionary<String, Object>)expando).ContainsKey(requiredKey))
					{
						result = true;
						break;
					}
				}
			}
			if (!result && willThrow)
			{
				throw new ServiceSerializationException($"One of these properties must be set: '{String.Join(", ", requiredKeys)}'");
			}
			return result;
		}

		public static bool ExpandoContainsKey(ExpandoObject expando, string key)
		{
			return ((IDictionary<String, Object>)expando).ContainsKey(key);
		}
	}
}
