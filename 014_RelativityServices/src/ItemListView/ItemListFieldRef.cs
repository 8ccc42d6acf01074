/*
 * Extends FieldRef with the settings an item list uses for one column: naming, width, formatting,
 * linking, filtering, sorting, grouping and pivot flags, and related object and view references.
 * The nullable ints mark settings that may be absent, and the Guid list stays null until it is
 * assigned.
 */
using Relativity.Services.Field;
using System;
using System.Collections.Generic;

namespace Relativity.Services.ItemListView
{
	public class ItemListFieldRef : FieldRef
	{
		public bool AllowHtml { get; set; }
		public int AvfID { get; set; }
		public string ColumnName { get; set; }
		public int? ConnectorFieldArtifactID { get; set; }
		public List<Guid> SourceFieldArtifactGuids { get; set; }
		public string DisplayName { get; set; }
		public string HeaderName { get; set; }
		public string TrueValue { get; set; }
		public string FalseValue { get; set; }
		public int FieldTypeID { get; set; }
		public string FormatString { get; set; }
		public string ItemListType { get; set; }
		public bool IsLinked { get; set; }
		public bool IsFilterable { get; set; }
		public bool IsSortable { get; set; }
		public bool IsSystem { get; set; }
		public bool IsReflected { get; set; }
		public bool IsRelational { get; set; }
		public string FriendlyName { get; set; }
		public int MaxLength { get; set; }
		public string StaticText { get; set; }
		/// <summary>
		/// Kept as a string, unlike the int widths in the result sets' width dictionaries.
		/// </summary>
		public string Width { get; set; }
		public bool Wrapping { get; set; }
		public bool DataGridEnabled { get; set; }
		public string FilterType { get; set; }
		public bool IncludeInTextIndex { get; set; }
		public int? PopupPickerView { get; set; }
		public int? FieldTreeView { get; set; }
		public int? AssociativeObjectTypeID { get; set; }
		public int Category { get; set; }
		public bool AllowGroupBy { get; set; }
		public bool AllowPivot { get; set; }
		public bool IsVisible { get; set; }
	}
}
