/*
 * Turns a raw field value into a typed value chosen by the field's FieldType, handing the
 * conversion to the injected ExpandoObjectConverter. A value may arrive as a single item or a
 * list, and object and choice fields also as nested lists. Conversion failures are rethrown with
 * the field name added to the message.
 */
namespace Relativity.Services.Objects.Serialization
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;
	using System.Linq;

	using Relativity.Services.Exceptions;
	using Relativity.Services.Objects.DataContracts;

	internal class FieldValueSerializer
	{
		private readonly ExpandoObjectConverter _expandoConverter;

		private const string _SECURITY = "Security";

		public FieldValueSerializer(ExpandoObjectConverter expandoConverter)
		{
			this._expandoConverter = expandoConverter;
		}

		public object UnpackFieldValue(object valueData, DataContracts.FieldType fieldType, string fieldName)
		{
			try {
				object result = null;

				//RelativityObjects
				switch (fieldType) {
					case DataContracts.FieldType.SingleObject:
						result = this.UnpackSingleOrMulti<RelativityObjectValue>(valueData);
						break;
					case DataContracts.FieldType.MultipleObject:
						result = this.UnpackMultiOrNestedMulti<RelativityObjectValue>(valueData);
						break;

					case DataContracts.FieldType.SingleChoice:
						result = this.UnpackSingleOrMulti<Choice>(valueData);
						break;
					case DataContracts.FieldType.MultipleChoice:
						result = this.UnpackMultiOrNestedMulti<Choice>(valueData);
						break;

					case DataContracts.FieldType.User:
						result = this.UnpackSingleOrMulti<DataContracts.User>(valueData);
						break;

					case DataContracts.FieldType.Date:
						result = this.UnpackSingleOrMulti<DateTime?>(valueData);
						break;

					case DataContracts.FieldType.FixedLengthText:
					case DataContracts.FieldType.LongText:
						// Text fields named Security, in any letter case, become a Security
						// object, and a non-ExpandoObject value gives null; fieldName must be
						// non-null here because Equals is called on it.
						result = fieldName.Equals(_SECURITY, StringComparison.InvariantCultureIgnoreCase) ? this.UnpackSecurityField(valueData) : this.UnpackSingleOrMultiText(valueData);
						break;

					case DataContracts.FieldType.Decimal:
					case DataContracts.FieldType.Currency:
						result = this.UnpackSingleOrMulti<decimal?>(valueData);
						break;

					case DataContracts.FieldType.WholeNumber:
						result = this.UnpackSingleOrMulti<int?>(valueData);
						break;

					case DataContracts.FieldType.YesNo:
						result = this.UnpackSingleOrMulti<bool?>(valueData);
						break;

					default:
						// Field types not listed above pass through unconverted.
						result = valueData;
						break;
				}

				return result;
			} catch (ServiceSerializationException ex) {
				// Keeps ex's inner exception rather than ex itself, so the root cause stays one
				// level deep.
				throw new ServiceSerializationException("Error deserializing value for field \"" + fieldName + "\": " + ex.Message, ex.InnerException);
			}
		}

		private Security UnpackSecurityField(object data)
		{
			return this._expandoConverter.ConvertToObject<Security>(data as ExpandoObject);
		}

		private object UnpackMultiOrNestedMulti<T>(object data)
		{
			// Only the first element decides the shape: if it is itself a list, the whole value is
			// read as List<List<T>>, e.g. [[a],[b]]. An empty list gives List<T>, and a value that
			// is not an object list gives null.
			IEnumerable<object> multi = data as IEnumerable<object>;
			if (multi == null) {
				return null;
			}

			Type elementType = typeof(List<T>);
			object firstNonNullElement = multi.FirstOrDefault();
			if (firstNonNullElement is IEnumerable<object>) {
				elementType = typeof(List<List<T>>);
			}

			return this._expandoConverter.ConvertToValue(elementType, data);
		}

		private object UnpackSingleOrMultiText(object data)
		{
			// An ExpandoObject or other dictionary here is read as a TextFieldError instead of
			// text.
			if (data is IDictionary<string, object>) {
				return this._expandoConverter.ConvertToValue<TextFieldError>(data);
			}

			return UnpackSingleOrMulti<string>(data);
		}

		private object UnpackSingleOrMulti<T>(object data)
		{
			// A string is IEnumerable<char>, not IEnumerable<object>, so text stays single, while
			// any object list becomes List<T>.
			return this._expandoConverter.ConvertToValue(data is IEnumerable<object> ? typeof(List<T>) : typeof(T), data);
		}
	}
}
