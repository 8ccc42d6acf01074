using System;

namespace Relativity.Kepler.Services
{
	/// <summary>
	/// Where a property's value is stored: table, column and alias, the field type, the artifact
	/// type, the member of the property's object the column fills, and the join that reaches it.
	/// A property filled from several columns carries one entry per column.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property, AllowMultiple = true)]
	public class DataLocationAttribute : Attribute
	{
		public DataLocationAttribute(string tableName, string columnName, string alias, object fieldType, int artifactTypeID = 0,
			string subPropertyName = "", string joinTableName = "", string joinColumnName = "", string propertyName = "")
		{
			this.TableName = tableName;
			this.ColumnName = columnName;
			this.Alias = alias;
			this.FieldType = fieldType;
			this.ArtifactTypeID = artifactTypeID;
			this.SubPropertyName = subPropertyName;
			this.JoinTableName = joinTableName;
			this.JoinColumnName = joinColumnName;
			this.PropertyName = propertyName;
		}

		/// <summary>
		/// A collection of artifact guids, read from the guid table joined on joinOnColumnName to
		/// parentTableName.parentColumnName.
		/// </summary>
		public DataLocationAttribute(string tableName, string columnName, string alias, int artifactTypeID, string subPropertyName,
			string joinOnColumnName, string parentTableName, string parentColumnName, string joinTableName = "", string joinColumnName = "",
			string propertyName = "")
			: this(tableName, columnName, alias, null, artifactTypeID, subPropertyName, joinTableName, joinColumnName, propertyName)
		{
			this.JoinOnColumnName = joinOnColumnName;
			this.ParentTableName = parentTableName;
			this.ParentColumnName = parentColumnName;
		}

		public string TableName { get; }
		public string ColumnName { get; }
		public string Alias { get; }
		public object FieldType { get; }
		public int ArtifactTypeID { get; }
		public string SubPropertyName { get; }
		public string JoinTableName { get; }
		public string JoinColumnName { get; }
		public string PropertyName { get; }
		public string JoinOnColumnName { get; }
		public string ParentTableName { get; }
		public string ParentColumnName { get; }
		public bool KeyField { get; set; }
		public string ArtifactTypeTableName { get; set; }
		public int FieldCodeTypeID { get; set; }
		public string MultipleObjectDataSourceJoinOn { get; set; }
		public string MultipleObjectParentDataSource { get; set; }
		public string MultipleObjectParentDataSourceJoinTo { get; set; }
	}
}
