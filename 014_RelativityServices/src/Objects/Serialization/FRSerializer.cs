/*
 * Converts between FieldRef and a loosely typed shape. Serializing emits an anonymous object with
 * four identifying members, and deserializing reads the same four keys from an ExpandoObject into
 * a new FieldRef.
 */
using System;
using Relativity.Services.Objects.Extensions;
using Relativity.Services.Objects.DataContracts;
using System.Dynamic;
using Relativity.Kepler.Serialization;

namespace Relativity.Services.Objects.Serialization
{
	public class FRSerializer : IModelSerializer<FieldRef>
	{
		public object TransformForSerialize(FieldRef model) {
			return new
			{
				ArtifactID = model.ArtifactID,
				Guid = model.Guid.ToString(),
				Name = model.Name,
				ViewFieldID = model.ViewFieldID
			};
		}

		public FieldRef TransformForDeserialize(dynamic data) {
			return PopulateFieldRef(data, new FieldRef());
		}

		private T parseEnum<T>(string value)
		{
			return (T)Enum.Parse(typeof(T), value, true);
		}

		private FieldRef PopulateFieldRef(dynamic expandoFieldref, FieldRef fieldRefToPopulate)
		{
			string artifactIDPropName = "ArtifactID";
			string namePropName = "Name";
			string guidPropName = "Guid";
			string longIdPropName = "ViewFieldID";
			// The dynamic input must really be an ExpandoObject, or this cast throws
			// InvalidCastException.
			ExpandoObject frAsExpando = (ExpandoObject)expandoFieldref;

			fieldRefToPopulate.ArtifactID = frAsExpando.GetPropertyWithKey<long>(artifactIDPropName, 0L).ObjectAsLongToInt(artifactIDPropName);
			fieldRefToPopulate.Name = frAsExpando.GetPropertyWithKey<string>(namePropName, string.Empty);

			Guid g;
			// If the string is missing or will not parse, TryParse returns false and the FieldRef
			// keeps the Guid it was constructed with.
			if (Guid.TryParse(frAsExpando.GetPropertyWithKey<string>(guidPropName, string.Empty), out g))
			{
				fieldRefToPopulate.Guid = g;
			}

			fieldRefToPopulate.ViewFieldID = frAsExpando.GetPropertyWithKey<long>(longIdPropName, 0L).ObjectAsLongToInt(longIdPropName);

			return fieldRefToPopulate;
		}
	}
}
