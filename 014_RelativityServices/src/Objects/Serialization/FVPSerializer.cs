/*
 * Maps FieldValuePair to and from a loosely typed shape. Reading requires a "Field" entry, turns
 * it into a Field through the shared ExpandoObjectConverter, and then has FieldValueSerializer
 * unpack "Value" using that field's FieldType and Name. Writing works the other way by hand: it
 * flattens the value according to FieldType into anonymous objects or arrays of them, and copies
 * six Field members beside it. In both directions Field must be present before Value can be
 * interpreted.
 */
namespace Relativity.Services.Objects.Serialization
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;
	using System.Linq;
	using Relativity.Services.Objects.DataContracts;
	using Relativity.Services.Objects.Extensions;
	using Relativity.Services.Exceptions;
	using Relativity.Kepler.Serialization;

	public class FVPSerializer : IModelSerializer<FieldValuePair>
	{
		private const string _FIELD = "Field";
		private const string _VALUE = "Value";

		private readonly FieldValueSerializer _valueSerializer;
		private readonly ExpandoObjectConverter _expandoConverter;

		public FVPSerializer()
		{
			_expandoConverter = new ExpandoObjectConverter();
			// The value serializer gets the same converter instance that turns Field entries into
			// objects.
			_valueSerializer = new FieldValueSerializer(_expandoConverter);
		}

		public FieldValuePair TransformForDeserialize(object data)
		{
			// Because this uses `as`, any input that is not an ExpandoObject yields null, and the
			// ContainsKey call below then throws NullReferenceException.
			IDictionary<string, object> expandoFvp = data as ExpandoObject;

			if (!expandoFvp.ContainsKey(_FIELD))
			{
				throw new ServiceSerializationException("Error deserializing FieldValuePair: The \"Field\" property is required but was not found.");
			}

			FieldValuePair ret = new FieldValuePair()
			{
				Field = _expandoConverter.ConvertToObject<Field>(expandoFvp[_FIELD] as ExpandoObject)
			};

			if (expandoFvp.ContainsKey(_VALUE))
			{
				// Field is assigned first because its FieldType and Name decide how the raw value
				// is unpacked.
				ret.Value = _valueSerializer.UnpackFieldValue(expandoFvp[_VALUE], ret.Field.FieldType, ret.Field.Name);
			}
			else
			{
				ret.Value = null;
			}

			return ret;
		}

		public T GetPropertyFromData<T>(string name, dynamic data)
		{
			IDictionary<string, object> expandoObj = (IDictionary<string, object>)data;
			object retVal = null;
			if (expandoObj.ContainsKey(name))
			{
				var expandoProp = expandoObj[name];
				retVal = _expandoConverter.ConvertToValue<T>(expandoProp);
			}

			return (T)retVal;
		}

		public object TransformForSerialize(FieldValuePair fvp)
		{
			object packedUpVal = null;
			// A null Value skips packing, but Field is still read below, so Field itself must not
			// be null.
			if (fvp.Value != null)
			{
				switch (fvp.Field.FieldType)
				{
					case FieldType.SingleObject:
						packedUpVal = PackUpSingleObject(fvp.Value);
						break;
					case FieldType.MultipleObject:
						packedUpVal = PackUpMultiObject(fvp.Value);
						break;
					case FieldType.SingleChoice:
						packedUpVal = PackUpSingleChoice(fvp.Value);
						break;
					case FieldType.MultipleChoice:
						packedUpVal = PackUpMultiChoice(fvp.Value);
						break;
					case FieldType.User:
						packedUpVal = PackUpUser(fvp.Value);
						break;
					default:
						packedUpVal = fvp.Value;
						break;
				}

				// This runs after the switch and replaces its result for any field named Security,
				// ignoring case, whatever its FieldType.
				if (fvp.Field.Name != null && fvp.Field.Name.Equals("Security", StringComparison.InvariantCultureIgnoreCase))
					packedUpVal = PackUpSecurity(fvp.Value);
			}


			return new
			{
				Field = new
				{
					ArtifactID = fvp.Field.ArtifactID,
					FieldCategory = fvp.Field.FieldCategory,
					FieldType = fvp.Field.FieldType,
					Guids = fvp.Field.Guids,
					Name = fvp.Field.Name,
					ViewFieldID = fvp.Field.ViewFieldID
				},
				Value = packedUpVal
			};
		}

		private object PackUpMultiChoice(object value)
		{
			// This logic exists to support the legacy 2-deep nested list structure of 
			// a multi-choice field.  First 'if' checks for the 2-deep nesting, otherwise
			// we expect a single level.
			if (value is List<List<object>>)
			{
				// Each inner list goes back through the single-level branches, giving an array of
				// arrays. For example, inner lists of 3 and 1 choices become an object[] holding
				// arrays of length 3 and 1.
				return (from retComp in value as List<List<object>> select PackUpMultiChoice(retComp)).ToArray();
			}

			if (value is List<List<Choice>>)
			{
				return (from retComp in value as List<List<Choice>> select PackUpMultiChoice(retComp)).ToArray();
			}

			if (value is List<object>)
			{
				return (from retComp in value as List<object> select PackUpSingleChoice(retComp)).ToArray();
			}
			else
			{
				// A value that is none of the four list types fails this cast with
				// InvalidCastException.
				return (from retComp in (List<Choice>)value select PackUpSingleChoice(retComp)).ToArray();
			}
		}

		private object PackUpSingleChoice(object value)
		{
			// Lists are accepted even for a single-choice field and become arrays of packed
			// choices, recursing through nested lists.
			if (value is List<object>)
			{
				return (from retComp in value as List<object> select PackUpSingleChoice(retComp)).ToArray();
			}
			else if (value is List<Choice>)
			{
				return (from retComp in value as List<Choice> select PackUpSingleChoice(retComp)).ToArray();
			}
			else if (value is SecuredReflectedFieldValue)
			{
				// A SecuredReflectedFieldValue passes through unchanged instead of being read as a
				// Choice.
				return value;
			}
			else
			{
				var retComp = (Choice)value;
				return new
				{
					ArtifactID = retComp.ArtifactID,
					Guids = retComp.Guids,
					Name = retComp.Name
				};
			}
		}

		private object PackUpMultiObject(object value)
		{
			// The value must be a List<RelativityObjectValue>, or the cast throws.
			return (from retComp in (List<RelativityObjectValue>)value select PackUpSingleObject(retComp)).ToArray();
		}

		private object PackUpSingleObject(object value)
		{
			// A single object becomes four members, including ItemSecured. Anything else is
			// treated as a list and packed element by element.
			if (value is RelativityObjectValue)
			{
				var retComp = value as RelativityObjectValue;

				return new
				{
					ArtifactID = retComp.ArtifactID,
					Guids = retComp.Guids,
					Name = retComp.Name,
					ItemSecured = retComp.ItemSecured
				};
			}
			else
			{
				return (from retComp in (List<RelativityObjectValue>)value select PackUpSingleObject(retComp)).ToArray();
			}
		}

		private object PackUpUser(object value)
		{
			if (value is List<object>)
			{
				return (from retComp in value as List<object> select PackUpUser(retComp)).ToArray();
			}
			else if (value is List<User>)
			{
				return (from retComp in value as List<User> select PackUpUser(retComp)).ToArray();
			}
			else if (value is SecuredReflectedFieldValue)
			{
				// As with choices, a SecuredReflectedFieldValue is returned as it is.
				return value;
			}
			else
			{
				var retComp = (User)value;
				return new 
				{
					ArtifactID = retComp.ArtifactID,
					EmailAddress = retComp.EmailAddress,
					Name = retComp.Name
				};
			}
		}

		private object PackUpSecurity(object value)
		{
			// Only the two flags are written, so no other Security data reaches the output.
			Security retComp = (Security)value;
			return new
			{
				OverwriteInheritedSecurity = retComp.OverwriteInheritedSecurity,
				UserCanEditSecurity = retComp.UserCanEditSecurity
			};
		}
	}
}
