/*
 * Gives the active view in full and the other views as dropdown entries, along with the field and
 * column-width dictionaries for them.
 */
using System.Collections.Generic;

namespace Relativity.Services.ItemListView
{
	public class ViewResultSet
	{
		public Relativity.Services.ItemListView.View ActiveView { get; set; }
		public List<Relativity.Services.ItemListView.ViewDataForDropdown> Views { get; set; }
		// <artifact ID, field ref>
		public Dictionary<int, Relativity.Services.ItemListView.ItemListFieldRef> FieldCollection { get; set; }
		// <column name, field width>
		public Dictionary<string, int> ViewFieldWidthCollection { get; set; }
	}
}
