/*
 * Wraps a list of pivot profile references as one result object.
 */
using Relativity.Services.PivotProfile;
using System.Collections.Generic;

namespace Relativity.Services.ItemListView
{
	public class PivotProfileResultSet
	{
		public List<PivotProfileRef> PivotProfiles { get; set; }
	}
}
