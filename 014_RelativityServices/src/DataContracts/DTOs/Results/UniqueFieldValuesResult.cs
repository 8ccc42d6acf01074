/*
 * Holds the distinct values for one named field and whether a value cap was reached.
 */
using System.Collections.Generic;

namespace Relativity.Services.DataContracts.DTOs.Results
{
	public class UniqueFieldValuesResult
	{
		public string FieldName { get; set; }

		public bool MaxNumberOfValuesReached { get; set; }

		public List<string> UniqueValues { get; set; }
	}
}
