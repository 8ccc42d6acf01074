/*
 * Optional text filters on field name, data type, description and Relativity field name.
 */
namespace Relativity.Services.FieldMapping
{
	public class FieldFilter
	{
		public string NameFilter { get; set; }
		public string DataTypeFilter { get; set; }
		public string DescriptionFilter { get; set; }
		public string RelativityFieldNameFilter { get; set; }
	}
}
