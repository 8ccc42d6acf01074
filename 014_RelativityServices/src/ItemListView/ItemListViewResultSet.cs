/*
 * Bundles the views found with a success flag and a message, plus two dictionaries that describe
 * fields and column widths for those views.
 */
using System.Collections.Generic;

namespace Relativity.Services.ItemListView
{
	public class ItemListViewResultSet
	{
		public bool Success { get; set; }
		public string Message { get; set; }
		public List<ItemListView> Views { get; set; }
		// <artifact ID, field ref>
		public Dictionary<int, ItemListFieldRef> FieldCollection { get; set; }
		// <column name, field width>
		public Dictionary<string, int> ViewFieldWidthCollection { get; set; }
	}
}
