/*
 * Wraps a list of object rules as one result, null until assigned.
 */
using System.Collections.Generic;

namespace Relativity.Services.ItemListView
{
	public class ObjectRuleResultSet
	{
		public List<ObjectRule> ObjectRules { get; set; }
	}
}
