/*
 * Holds queried choices plus a flag for whether a UI limit was exceeded.
 */
using System.Collections.Generic;

namespace Relativity.Services.ChoiceQuery
{
	public class QueryWithLimitForUICheckResult 
	{                
		public QueryWithLimitForUICheckResult()
		{
			// Starts as an empty list rather than null, until a caller replaces it.
			Choices = new List<Choice>();
		}

		public IList<Choice> Choices { get; set; }

		public bool LimitForUIExceeded { get; set; }
	}
}
