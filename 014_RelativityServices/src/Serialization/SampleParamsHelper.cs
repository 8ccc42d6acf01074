/*
 * Each of the five keys is looked up in turn through FieldRefHelper.TryGet, converted and written
 * to the SampleParameters. A bad value becomes a ServiceSerializationException that names the key
 * that failed.
 */
namespace Relativity.Services.Serialization
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;

	using Relativity.Services.DataContracts.DTOs.Support;
	using Relativity.Services.Exceptions;

	/// <summary>
	/// Copies the sample parameters of a request body into a SampleParameters, accepting each key
	/// in capitalised or lower-case spelling; keys left out keep their defaults.
	/// </summary>
	public static class SampleParamsHelper
	{
		public static void SetSampleParams(ExpandoObject expando, SampleParameters sampleParams, string fieldName)
		{
			IDictionary<string, object> values = expando;
			object value;
			// Assigned inside each TryGet call, so the catch knows which key was being read.
			string key = null;

			try
			{
				if (FieldRefHelper.TryGet(values, key = "ExistingToken", out value))
				{
					// The value's text is parsed as a Guid, so a non-GUID string fails with a
					// FormatException.
					sampleParams.ExistingToken = new Guid(value.ToString());
				}

				if (FieldRefHelper.TryGet(values, key = "MarginOfError", out value))
				{
					sampleParams.MarginOfError = Convert.ToDecimal(value);
				}

				if (FieldRefHelper.TryGet(values, key = "ConfidenceLevel", out value))
				{
					sampleParams.ConfidenceLevel = Convert.ToDecimal(value);
				}

				if (FieldRefHelper.TryGet(values, key = "FixedSampleSize", out value))
				{
					sampleParams.FixedSampleSize = Convert.ToInt32(value);
				}

				if (FieldRefHelper.TryGet(values, key = "SamplingPercentage", out value))
				{
					sampleParams.SamplingPercentage = Convert.ToDecimal(value);
				}
			}
			catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
			{
				// For example, fieldName "sample" and MarginOfError "abc" give "Parameter
				// 'sample.MarginOfError' has an invalid value."; any other exception type passes
				// through unchanged.
				throw new ServiceSerializationException($"Parameter '{fieldName}.{key}' has an invalid value.");
			}
		}
	}
}
