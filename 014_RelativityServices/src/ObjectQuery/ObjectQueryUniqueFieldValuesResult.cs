/*
 * Lists the unique values found for one field, with a flag set when a maximum number of values was
 * reached.
 */
using System.Collections.Generic;

namespace Relativity.Services.ObjectQuery
{
	public class ObjectQueryUniqueFieldValuesResult
	{
		public string FieldName { get; set; }
		public bool MaxNumberOfValuesReached { get; set; }
		public List<string> UniqueValues { get; set; }
	}
}
