/*
 * Converts FieldRefValuePair in both directions. Reading takes "Field" and "Value" from an
 * ExpandoObject, passes the field part to FRSerializer, and keeps the value exactly as it came.
 */
using System.Dynamic;
using Relativity.Services.Objects.Extensions;
using Relativity.Services.Objects.DataContracts;
using Relativity.Kepler.Serialization;

namespace Relativity.Services.Objects.Serialization
{
	public class FRVPSerializer : IModelSerializer<FieldRefValuePair>
	{
		/// <summary>
		/// Expression-bodied, so every read of this member builds a new FRSerializer.
		/// </summary>
		FRSerializer _fieldRefSerializer => new FRSerializer();

		public object TransformForSerialize(FieldRefValuePair model) {

			return new
			{
				Field = model.Field,
				Value = model.Value
			};
		}

		public FieldRefValuePair TransformForDeserialize(object data) {
			ExpandoObject expandoFieldRef = (ExpandoObject)data;

			object field = expandoFieldRef.GetPropertyWithKey<object>("Field", null);
			object value = expandoFieldRef.GetPropertyWithKey<object>("Value", null);

			FieldRef frToUse = null;

			// When the Field key is absent, Field stays null and FRSerializer, which casts its
			// input to ExpandoObject, is never called.
			if (field != null)
			{
				frToUse = _fieldRefSerializer.TransformForDeserialize(field);
			}

			return new FieldRefValuePair() { Field = frToUse, Value = value };
		}
	}
}
