/*
 * Converts Query objects to and from the loosely typed shape used by the serializer. Serializing
 * emits only the condition and the sort list as an anonymous object. Deserializing expects an
 * ExpandoObject and looks up each known property under two spellings, checked in a fixed order.
 * Each value found is type-checked or handed to a helper or to SortSerializer, and a wrong type
 * raises ServiceSerializationException naming the key that was read. Absent keys mostly leave the
 * Query as constructed.
 */
namespace Relativity.Services.Serialization
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;
	using System.Linq;

	using Relativity.Kepler.Serialization;
	using Relativity.Services.Exceptions;

	public class QuerySerializer : IModelSerializer<Query>
	{
		/// <summary>
		/// RelationalField, SampleParameters, SearchProviderCondition, RowCondition and
		/// ExecutingSavedSearchId are not written, so they are lost on a round trip through this
		/// serializer.
		/// </summary>
		public object TransformForSerialize(Query model)
		{
			var data = new
			{
				condition = model.Condition,
				sorts = model.Sorts
			};

			return data;
		}

		public Query TransformForDeserialize(object data)
		{
			// The dynamic view is used only to read a value after the ExpandoObject lookup has
			// confirmed its key exists.
			dynamic dataDynamic = data;

			Query query = new Query();

			// Condition
			object conditionData = null;
			// Records which spelling matched, so the error message echoes the caller's own key,
			// for example "Condition" rather than "condition".
			string conditionParamName = string.Empty;
			// Casting data to ExpandoObject here means any other input type fails with
			// InvalidCastException before any field is read.
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "condition"))
			{
				conditionData = dataDynamic.condition;
				conditionParamName = "condition";
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "Condition"))
			{
				conditionData = dataDynamic.Condition;
				conditionParamName = "Condition";
			}

			// A missing or null condition is accepted and leaves Condition unset, while a
			// non-string such as a number is rejected.
			if (conditionData is string)
			{
				query.Condition = conditionData.ToString();
			}
			else if (conditionData != null)
			{
				throw new ServiceSerializationException(string.Format("Parameter '{0}' has an invalid value.  Expecting a string.", conditionParamName));
			}

			// Sorts
			object sortsData = null;
			string sortsParamName = string.Empty;
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "sorts"))
			{
				sortsData = dataDynamic.sorts;
				sortsParamName = "sorts";
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "Sorts"))
			{
				sortsData = dataDynamic.Sorts;
				sortsParamName = "Sorts";
			}

			// An empty list adds no sorts, and a non-list value such as a single object throws.
			// Each element is read by a fresh SortSerializer and appended in input order, which
			// requires query.Sorts to be non-null already.
			if (sortsData is List<object> && ((List<object>)sortsData).Any())
			{
				foreach (var item in (List<object>)sortsData)
				{
					SortSerializer serializer = new SortSerializer();
					Sort sort = serializer.TransformForDeserialize(item);
					query.Sorts.Add(sort);
				}
			}
			else if (sortsData != null && !(sortsData is List<object>))
			{
				throw new ServiceSerializationException(string.Format("Parameter '{0}' has an invalid value.  Expecting a collection of Sort objects.", sortsParamName));
			}

			// RelationalField
			dynamic relationalFieldData = null;
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "relationalField"))
			{
				relationalFieldData = dataDynamic.relationalField;
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "RelationalField"))
			{
				relationalFieldData = dataDynamic.RelationalField;
			}

			if (relationalFieldData != null)
			{
				FieldRefHelper.SetFieldRef(relationalFieldData, query.RelationalField, "RelationalField");
			}

			// SampleParameters
			dynamic sampleParamsData = null;
			// SampleParameters is replaced with a new instance even when the input has none, so
			// any value set by the Query constructor is discarded.
			query.SampleParameters = new Services.DataContracts.DTOs.Support.SampleParameters();
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "sampleParameters"))
			{
				sampleParamsData = dataDynamic.sampleParameters;
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "SampleParameters"))
			{
				sampleParamsData = dataDynamic.SampleParameters;
			}

			if (sampleParamsData != null)
			{
				SampleParamsHelper.SetSampleParams(sampleParamsData, query.SampleParameters, "SampleParameters");
			}

			// SearchProviderCondition
			dynamic spcData = null;
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "searchProviderCondition"))
			{
				spcData = dataDynamic.searchProviderCondition;
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "SearchProviderCondition"))
			{
				spcData = dataDynamic.SearchProviderCondition;
			}

			if (spcData != null)
			{
				// Only the lowercase input and artifactId members are read. A non-string input
				// becomes null, and artifactId is cast to int from the dynamic value.
				var spc = new Services.Search.SearchProviderCondition
				{
					Input = spcData.input as string,
					SearchIndex = new SearchIndex.SearchIndexRef((int)spcData.artifactId)
				};

				query.SearchProviderCondition = spc;
			}

			// RowCondition
			object rowConditionData = null;
			string rowConditionParamName = string.Empty;
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "rowCondition"))
			{
				rowConditionData = dataDynamic.rowCondition;
				rowConditionParamName = "rowCondition";
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "RowCondition"))
			{
				rowConditionData = dataDynamic.RowCondition;
				rowConditionParamName = "RowCondition";
			}

			if (rowConditionData is string)
			{
				query.RowCondition = rowConditionData.ToString();
			}
			else if (rowConditionData != null)
			{
				throw new ServiceSerializationException(string.Format("Parameter '{0}' has an invalid value.  Expecting a string.", rowConditionParamName));
			}

			// ExecutingSavedSearchId
			object execIdData = null;
			string execIdParamName = string.Empty;
			// Unlike the other fields, the capitalized spelling is checked first here.
			if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "ExecutingSavedSearchId"))
			{
				execIdData = dataDynamic.ExecutingSavedSearchId;
				execIdParamName = "ExecutingSavedSearchId";
			}
			else if (TransformHelpers.ExpandoContainsKey((ExpandoObject)data, "executingSavedSearchId"))
			{
				execIdData = dataDynamic.executingSavedSearchId;
				execIdParamName = "executingSavedSearchId";
			}

			if (execIdData != null)
			{
				// Convert.ToInt32 accepts numbers and numeric strings, so 42L and "42" both become
				// 42. Format and cast failures are rewrapped with the key name, but others, such
				// as OverflowException for "99999999999", are rethrown unchanged.
				try
				{
					query.ExecutingSavedSearchId = Convert.ToInt32(execIdData);
				}
				catch (Exception ex)
				{
					if (ex is FormatException || ex is InvalidCastException)
					{
						throw new ServiceSerializationException(string.Format("Parameter '{0}' has an invalid value.  Expecting an integer.", execIdParamName));
					}

					throw;
				}
			}

			return query;
		}
	}
}
