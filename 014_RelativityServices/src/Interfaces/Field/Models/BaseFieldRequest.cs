using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Contains all information about the base Field object in Relativity
	/// </summary>
	public class BaseFieldRequest
	{
		/// <summary>
		/// Gets or sets the Field name
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the Object Type the field being created belongs to
		/// </summary>
		public ObjectTypeIdentifier ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the Source of the field being created, e.g Extracted Text token
		/// </summary>
		public string Source { get; set; }

		/// <summary>
		/// Gets or sets a value denoting whether the field being created is required in Relativity
		/// </summary>
		public bool IsRequired { get; set; }

		/// <summary>
		/// Gets or sets the fields the data of the field being created is propagated to in the workspace
		/// </summary>
		public List<ObjectIdentifier> PropagateTo { get; set; }

		/// <summary>
		/// Gets or sets a value denoting whether the field being created's data is associated dynamically with other documents in the workspace
		/// </summary>
		public bool IsLinked { get; set; }

		/// <summary>
		/// Gets or sets a value denoting whether the field being created has a filter type associated with it
		/// </summary>
		public FilterType FilterType { get; set; }

		/// <summary>
		/// A value, in Relativity, denoting the width of the field. Only applicable for specific field controls
		/// </summary>
		public int? Width { get; set; }

		/// <summary>
		/// Indicates whether the field is able to be grouped upon or not in Relativity
		/// </summary>
		public bool AllowGroupBy { get; set; }

		/// <summary>
		/// Indicates whether the field is able to be pivoted upon in Relativity
		/// </summary>
		public bool AllowPivot { get; set; }

		/// <summary>
		/// Indicates whether the field is able to be sortTallied upon in Relativity
		/// </summary>
		public bool AllowSortTally { get; set; }

		/// <summary>
		/// Defines a list of specific Relativity Applications this field is attached to in Relativity
		/// </summary>
		public List<ObjectIdentifier> RelativityApplications { get; set; }

		/// <summary>
		/// Represents the keywords associated with this field's ORM Object Type definition
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Represents the notes associated with this field's ORM Object Type definition
		/// </summary>
		public string Notes { get; set; }
	}
}
