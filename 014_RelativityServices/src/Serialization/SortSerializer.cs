/*
 * Converts Sort objects to and from a serialized form: serializing copies direction, field
 * identifier and order into an anonymous object, while deserializing reads a dynamic object,
 * parsing direction through GetSortEnum and reading order only when it is present.
 */
namespace Relativity.Services.Serialization
{
	using System;

    using Relativity.Kepler.Serialization;
	using Services.Exceptions;
	using Services.Field;
	using SortEnum = Relativity.Services.Objects.DataContracts.SortEnum;

	public class SortSerializer : IModelSerializer<Sort>
	{
		public object TransformForSerialize(Sort model)
		{
			return new 
			{
				Direction = model.Direction,
				FieldIdentifier = model.FieldIdentifier,
				Order = model.Order
			};
		}

		public Sort TransformForDeserialize(object data)
		{
			dynamic modelFields = data;

			Sort sort = new Sort();

			sort.Direction = this.GetSortEnum(modelFields.Direction);
			FieldRefHelper.SetFieldRef(modelFields.FieldIdentifier, sort.FieldIdentifier, "FieldIdentifier");

			if (TransformHelpers.ExpandoContainsKey(modelFields, "Order"))
			{
				// Order is optional, so when it is absent the new Sort keeps whatever Order it
				// started with.
				sort.Order = (int)TransformHelpers.ObjectAsLongToInt(modelFields.Order, "Order");
			}

			return sort;
		}

		internal SortEnum GetSortEnum(object value)
		{

			if (value == null)
			{
				throw new ServiceSerializationException("Invalid Sort Direction value");
			}

			// A number
			int intValue;
			// Numeric input such as 1 or "1" is accepted only when it matches a defined SortEnum
			// value; any other number throws instead of falling through to name parsing.
			if (Int32.TryParse(Convert.ToString(value), out intValue))
			{
				if (Enum.IsDefined(typeof(SortEnum), intValue))
				{
					return (SortEnum)intValue;
				}
				// Number outside the valid range
				throw new ServiceSerializationException($"Invalid Sort Direction value: '{value}'");
			}

			// A valid string value, case insensitive
			SortEnum enumValue;
			// Otherwise the text is matched against the member names, ignoring case.
			if (Enum.TryParse(Convert.ToString(value), ignoreCase: true, result: out enumValue))
			{
				return enumValue;
			}

			// No valid value
			throw new ServiceSerializationException($"Invalid Sort Direction value: '{value.ToString()}'");
		}
	}
}
