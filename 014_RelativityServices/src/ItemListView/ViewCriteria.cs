/*
 * One condition row of a view. It holds an operator and value, text for opening and closing
 * brackets and a boolean operator for joining rows, a NOT flag, and table and field names for
 * related objects. The nullable ParentViewCriteriaId lets a row point to another row or to none.
 */
namespace Relativity.Services.ItemListView
{
	public class ViewCriteria
	{
		public int ViewCriteriaId { get; set; }
		public int ArtifactViewFieldId { get; set; }
		public int ViewId { get; set; }
		public string Operator { get; set; }
		public string Value { get; set; }
		public string ColumnName { get; set; }
		public string BeginParenthesis { get; set; }
		public string EndParenthesis { get; set; }
		public string BooleanOperator { get; set; }
		public bool NotOperator { get; set; }

		public string AssociatedObjectName { get; set; }
		public string TableName { get; set; }
		public string DataSourceIdField { get; set; }
		public string DataFieldName { get; set; }
		public string DisplayFieldName { get; set; }
		public int? ParentViewCriteriaId { get; set; }
	}
}
