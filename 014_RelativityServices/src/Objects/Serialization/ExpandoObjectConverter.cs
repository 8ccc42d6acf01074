/*
 * Converts typed objects to ExpandoObject property bags and back by reflection, and turns loosely
 * typed raw values into target CLR types. UnpackValue picks a path per target type (pass-through,
 * string, nullable, value type, list or nested object) and recurses through ConvertToObject and
 * UnpackCollection. A ConverterContextStack gains a frame for each type or property entered and is
 * popped only on success, so after a throw it still holds the path to the failing value. The
 * public entry points turn that path into a ServiceSerializationException message.
 */
namespace Relativity.Services.Objects.Serialization
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Dynamic;
	using System.Globalization;
	using System.Linq;
	using System.Reflection;

	using Relativity.Services.Exceptions;

	internal class ExpandoObjectConverter
	{
		private const int _DECIMAL_PLACES = 2;

		public ExpandoObject ConvertToExpando<T>(T input)
		{
			return this.ConvertToExpando(typeof(T), input);
		}

		/// <summary>
		/// Reflects over the given type, not input's runtime type; indexers, properties lacking a
		/// getter or setter, and null values are left out, so Name = "a" with a null Id yields a
		/// bag holding only Name.
		/// </summary>
		public ExpandoObject ConvertToExpando(Type type, object input)
		{
			var properties = type.GetProperties();
			var expando = new ExpandoObject();
			var expandoDictionary = (IDictionary<string, object>)expando;
			foreach (var property in properties) {
				bool canUseProperty = property.CanRead && property.CanWrite
									  && !property.GetIndexParameters().Any();
				if (canUseProperty) {
					string propertyName = property.Name;
					object value = property.GetValue(input);
					if (value != null) {
						expandoDictionary.Add(propertyName, value);
					}
				}
			}

			return expando;
		}

		public T ConvertToObject<T>(ExpandoObject expando)
		{
			return (T)this.ConvertToObject(typeof(T), expando);
		}

		/// <summary>
		/// Each call gets its own stack. A ServiceSerializationException from inside only gains the
		/// failing type's name as a prefix, while any other exception becomes an "Expected ... but
		/// found ..." message.
		/// </summary>
		public object ConvertToObject(Type type, ExpandoObject expando)
		{
			var context = new ConverterContextStack();
			try {
				context.PushType(type);
				return this.ConvertToObject(type, expando, context);
			} catch (ServiceSerializationException ex) {
				throw this.WrapServiceSerializationException(context, ex);
			} catch (Exception ex) {
				throw this.CreateServiceSerializationException(context, ex);
			}
		}

		public object ConvertToValue<T>(object rawValue)
		{
			return this.ConvertToValue(typeof(T), rawValue);
		}

		public object ConvertToValue(Type type, object rawValue)
		{
			var context = new ConverterContextStack();
			try {
				context.PushType(type);
				return this.UnpackValue(type, rawValue, context);
			} catch (ServiceSerializationException ex) {
				throw this.WrapServiceSerializationException(context, ex);
			} catch (Exception ex) {
				throw this.CreateServiceSerializationException(context, ex);
			}
		}

		/// <summary>
		/// Needs a public parameterless constructor on type. Keys match properties
		/// case-insensitively and an unknown key throws; null values and properties lacking a
		/// getter or setter are skipped and keep their defaults. Two properties whose names differ
		/// only in case make ToDictionary throw.
		/// </summary>
		private object ConvertToObject(Type type, ExpandoObject expando, ConverterContextStack context)
		{
			if (expando == null) {
				return null;
			}

			ExpandoObject src = expando;
			object result = Activator.CreateInstance(type);
			Dictionary<string, PropertyInfo> properties = type.GetProperties().ToDictionary(p => p.Name, StringComparer.InvariantCultureIgnoreCase);
			foreach (KeyValuePair<string, object> pair in src) {
				PropertyInfo propertyInfo;
				if (properties.TryGetValue(pair.Key, out propertyInfo)) {
					bool canUseProperty = pair.Value != null
										  && propertyInfo.CanRead && propertyInfo.CanWrite
										  && !propertyInfo.GetIndexParameters().Any();
					if (canUseProperty) {
						// Pushed before unpacking so an error names this property, and popped only
						// after a successful set.
						context.PushProperty(propertyInfo.PropertyType, propertyInfo.Name);
						object value = this.UnpackValue(propertyInfo.PropertyType, pair.Value, context);
						propertyInfo.SetValue(result, value);
						context.Pop();
					}
				} else {
					throw new ServiceSerializationException("Found property \"" + pair.Key + "\", which does not exist on the object type.");
				}
			}

			return result;
		}

		private object UnpackValue(Type type, object rawValue, ConverterContextStack context)
		{
			// Nested calls overwrite this, so error messages show the innermost raw value reached.
			context.Value = rawValue;
			object result;
			// The nullable test must come before the IsValueType test, because Nullable<T> is
			// itself a value type.
			if (type == typeof(object) || type.IsAssignableFrom(rawValue?.GetType())) {
				result = rawValue;
			} else if (type == typeof(string)) {
				// A cast, not a conversion: a non-string value such as a number throws
				// InvalidCastException.
				result = (string)rawValue;
			} else if (Nullable.GetUnderlyingType(type) != null) {
				result = this.UnpackNullableType(type, rawValue, context);
			} else if (type.IsValueType) {
				result = this.UnpackValueType(type, rawValue);
			} else if (typeof(IList).IsAssignableFrom(type)) {
				result = this.UnpackCollection(type, rawValue, context);
			} else {
				// A raw value that is not an ExpandoObject becomes null here, so the result is
				// null rather than an error.
				ExpandoObject expando = rawValue as ExpandoObject;
				result = this.ConvertToObject(type, expando, context);
			}

			return result;
		}

		private object UnpackValueType(Type type, object rawValue)
		{
			// A null for a non-nullable value type ends up reported by GetValueError as found
			// "null".
			if (rawValue == null) {
				throw new ArgumentNullException();
			}

			object result;
			if (type == typeof(Guid)) {
				result = Guid.Parse(rawValue?.ToString());
			} else if (type.IsEnum) {
				result = Enum.Parse(type, rawValue.ToString());
			} else if (type == typeof(decimal)) {
				result = this.ParseDecimal(rawValue);
			} else if (type == typeof(DateTime)) {
				result = DateTime.Parse(rawValue?.ToString());
			} else {
				// Uses the current culture: a long 5 becomes int 5, the string "12" becomes 12,
				// and an out-of-range number throws OverflowException.
				result = Convert.ChangeType(rawValue, type, CultureInfo.CurrentCulture);
			}

			return result;
		}

		private object UnpackNullableType(Type type, object rawValue, ConverterContextStack context)
		{
			object result;
			if (rawValue == null) {
				result = null;
			} else {
				Type valueType = Nullable.GetUnderlyingType(type);
				context.PushType(valueType);
				result = this.UnpackValue(valueType, rawValue, context);
				context.Pop();
			}

			return result;
		}

		private IList UnpackCollection(Type type, object rawValue, ConverterContextStack context)
		{
			IList result = null;
			if (rawValue != null) {
				Type elementType;
				IList collection;
				// Arrays are collected in an ArrayList and copied into a typed array once the item
				// count is known.
				if (type.IsArray) {
					elementType = type.GetElementType() ?? typeof(object);
					collection = new ArrayList();
				} else {
					elementType = type.IsGenericType ? type.GenericTypeArguments[0] : typeof(object);
					collection = (IList)Activator.CreateInstance(type);
					result = collection;
				}

				var list = rawValue as IEnumerable;
				if (list != null) {
					context.PushType(elementType);
					foreach (var itemValue in list) {
						object item = this.UnpackValue(elementType, itemValue, context);
						collection.Add(item);
					}

					context.Pop();
				} else {
					throw new ArgumentException("Value is not a collection type.");
				}

				if (type.IsArray) {
					var array = Array.CreateInstance(elementType, collection.Count);
					((ArrayList)collection).CopyTo(array);
					result = array;
				}
			}

			return result;
		}

		private decimal ParseDecimal(object value)
		{
			decimal result;
			// Non-decimal input goes through text, so a double such as 0.1 becomes 0.1m from its
			// round-trip string. The final rounding uses Math.Round's default to-even rule: 2.345
			// gives 2.34 and 2.355 gives 2.36.
			if (value is decimal) {
				result = (decimal)value;
			} else if (value is string) {
				result = decimal.Parse(value as string);
			} else if (value is double) {
				result = this.ParseDoubleAsDecimal((double)value);
			} else {
				var valueAsDouble = double.Parse(value.ToString());
				result = this.ParseDoubleAsDecimal(valueAsDouble);
			}

			result = Math.Round(result, _DECIMAL_PLACES);
			return result;
		}

		private decimal ParseDoubleAsDecimal(double doubleValue)
		{
			IFormatProvider culture = CultureInfo.CurrentCulture;
			// One culture both formats and parses, so the decimal separator matches; AllowExponent
			// accepts round-trip output like "1E-05", and values outside the decimal range throw
			// OverflowException.
			return decimal.Parse(doubleValue.ToString("R", culture), NumberStyles.AllowDecimalPoint | NumberStyles.AllowExponent | NumberStyles.AllowLeadingSign, culture);
		}

		/// <summary>
		/// Pops frames from the innermost outwards, stopping at the first property frame. The
		/// innermost type and the last raw value start the message; each outer nullable frame adds
		/// "?" and each outer list or array wraps it. E.g. a Foo whose property Ids is
		/// List&lt;int?&gt; with an item "x" leaves frames Int32, Int32?, Ids, Foo, giving
		/// "Expected property "Ids" to be List&lt;Int32?&gt;, but found a collection containing "x"
		/// instead." and leaving Foo on the stack.
		/// </summary>
		private string GetValueError(ConverterContextStack context)
		{
			string typeMessage = null;
			string valueMessage = null;
			string keyMessage = "value";
			while (context.Count > 0) {
				ConverterFrame x = context.Pop();
				if (typeMessage == null) {
					if (typeof(IList).IsAssignableFrom(x.Type)) {
						typeMessage = "a collection";
					} else {
						typeMessage = x.Type.Name;
					}

					if (context.Value == null) {
						valueMessage = "\"null\"";
					} else {
						valueMessage = String.Format("\"{0}\"", context.Value);
					}
				} else if (Nullable.GetUnderlyingType(x.Type) != null) {
					typeMessage += "?";
				} else if (typeof(IList).IsAssignableFrom(x.Type)) {
					if (x.Type.IsArray) {
						typeMessage += "[]";
					} else {
						typeMessage = "List<" + typeMessage + ">";
					}

					valueMessage = "a collection containing " + valueMessage;
				}

				if (x.PropertyName != null) {
					keyMessage = "property \"" + x.PropertyName + "\"";
					break;
				}
			}

			if (typeMessage != null) {
				return "Expected " + keyMessage + " to be " + typeMessage + ", but found " + valueMessage + " instead.";
			}

			return String.Empty;
		}

		private string GetTypeError(ConverterContextStack context)
		{
			if (context.Count > 0) {
				ConverterFrame frame = context.Pop();
				return "Error deserializing " + frame.Type.Name + ": ";
			}

			return String.Empty;
		}

		private ServiceSerializationException WrapServiceSerializationException(ConverterContextStack context, ServiceSerializationException exception)
		{
			string typeMessage = this.GetTypeError(context);
			if (exception.InnerException != null) {
				return new ServiceSerializationException(typeMessage + exception.Message, exception.InnerException);
			}

			return new ServiceSerializationException(typeMessage + exception.Message);
		}

		private ServiceSerializationException CreateServiceSerializationException(ConverterContextStack context, Exception innerException)
		{
			// GetValueError must run first: it consumes frames down to the property, so
			// GetTypeError then names the owning type. When no frames remain, the inner
			// exception's message is used.
			string valueMessage = this.GetValueError(context);
			string errorMessage = this.GetTypeError(context) + valueMessage;
			if (errorMessage == string.Empty) {
				errorMessage = innerException.Message;
			}

			return new ServiceSerializationException(errorMessage, innerException);
		}

		private class ConverterFrame
		{
			public ConverterFrame(Type type)
			{
				this.Type = type;
			}

			public ConverterFrame(Type type, string propertyName)
				: this(type)
			{
				this.PropertyName = propertyName;
			}

			public Type Type { get; }

			public string PropertyName { get; }
		}

		private class ConverterContextStack : Stack<ConverterFrame>
		{
			public object Value { get; set; }

			public void PushProperty(Type type, string propertyName)
			{
				this.Push(new ConverterFrame(type, propertyName));
			}

			public void PushType(Type type)
			{
				this.Push(new ConverterFrame(type));
			}
		}
	}
}
