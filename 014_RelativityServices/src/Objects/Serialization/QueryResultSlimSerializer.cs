/*
 * Serializes a QueryResultSlim by converting it whole to an ExpandoObject. Deserializing converts
 * it back and then replaces each raw cell in every object's Values with a value unpacked for the
 * matching Field.
 */
namespace Relativity.Services.Objects.Serialization
{
	using System.Dynamic;
	using Relativity.Services.Objects.DataContracts;
	using Relativity.Services.Objects.Extensions;
	using Relativity.Kepler.Serialization;

	public class QueryResultSlimSerializer : IModelSerializer<QueryResultSlim>
	{
		readonly ExpandoObjectConverter _objectConverter;
		readonly FieldValueSerializer _valueSerializer;

		public QueryResultSlimSerializer()
		{
			this._objectConverter = new ExpandoObjectConverter();
			this._valueSerializer = new FieldValueSerializer(_objectConverter);
		}

		public object TransformForSerialize(QueryResultSlim model)
		{
			return _objectConverter.ConvertToExpando(model);
		}

		public QueryResultSlim TransformForDeserialize(object data)
		{
			ExpandoObject expandoQrs = data as ExpandoObject;

			QueryResultSlim reconstitutedQrs = _objectConverter.ConvertToObject<QueryResultSlim>(expandoQrs);

			// Values are positional: entry i of each object belongs to Fields[i], so every Values
			// list needs at least Fields.Count entries. For example, 2 fields and 3 objects give 6
			// UnpackFieldValue calls, each overwriting its cell in place.
			for (int fieldIndex = 0; fieldIndex < reconstitutedQrs.Fields.Count; fieldIndex++)
			{
				Field field = reconstitutedQrs.Fields[fieldIndex];
				foreach (RelativityObjectSlim obj in reconstitutedQrs.Objects)
				{
					object fieldValueDynamic = obj.Values[fieldIndex];

					object valueObject = _valueSerializer.UnpackFieldValue(fieldValueDynamic, field.FieldType, field.Name);

					obj.Values[fieldIndex] = valueObject;
				}
			}

			return reconstitutedQrs;
		}
	}
}
