namespace Relativity.Services.ViewManager.Models
{
	using System;

	/// <summary>
	/// Response for a view read.
	/// </summary>
	public class ViewResponse
	{
		/// <summary>
		/// Gets or sets artifact id of the view.
		/// </summary>
		/// <value>
		/// Artifact id of the view.
		/// </value>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of the view.
		/// </summary>
		/// <value>
		/// Name of the view.
		/// </value>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the artifact type id of the view.
		/// </summary>
		/// <value>
		/// The artifact type id of the view.
		/// </value>
		public int ArtifactTypeID { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the view should be visible.
		/// </summary>
		/// <value>
		/// A value indicating whether the view should be visible.
		/// </value>
		public bool IsVisible { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether links in the view should be rendered.
		/// </summary>
		/// <value>
		/// A value indicating whether links in the view should be rendered.
		/// </value>
		public bool RenderLinks { get; set; }

		/// <summary>
		/// Gets or sets the type of the view.
		/// </summary>
		/// <value>
		/// The type of the view.
		/// </value>
		public string Type { get; set; }

		/// <summary>
		/// Gets or sets the order of the view.
		/// </summary>
		/// <value>
		/// The order of the view.
		/// </value>
		public int? Order { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether view is a report.
		/// </summary>
		/// <value>
		/// A value indicating whether view is a report.
		/// </value>
		public bool IsReport { get; set; }

		/// <summary>
		/// Gets or sets the id of a field to be used when a view is grouped by family (field id).
		/// </summary>
		/// <value>
		/// The id of a field to be used when a view is grouped by family (field id).
		/// </value>
		public int ViewByFamily { get; set; }

		/// <summary>
		/// Gets or sets the query hint.
		/// </summary>
		/// <value>
		/// The query hint.
		/// </value>
		public string QueryHint { get; set; }

		/// <summary>
		/// Gets or sets the search text for the view.
		/// </summary>
		/// <value>
		/// The search text for the view.
		/// </value>
		public string SearchText { get; set; }

		/// <summary>
		/// Gets or sets artifact id of the search provider used with this view.
		/// </summary>
		/// <value>
		/// An artifact id of the search provider used with this view.
		/// </value>
		public int? SearchProviderID { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this view is available in the object tab on the Relativity UI.
		/// </summary>
		/// <value>
		/// A value indicating whether this view is available in the object tab on the Relativity UI.
		/// </value>
		public bool AvailableInObjectTab { get; set; }

		/// <summary>
		/// Gets or sets an artifact id of visualization type.
		/// </summary>
		/// <value>
		/// An artifact id of visualization type.
		/// </value>
		public int VisualizationType { get; set; }

		/// <summary>
		/// Gets or sets artifact id of a thread method to be used when a view is grouped by field.
		/// </summary>
		/// <value>
		/// An artifact id of a thread method to be used when a view is grouped by field.
		/// </value>
		public int? ThreadMethod { get; set; }

		/// <summary>
		/// Gets or sets artifact id of a field to be displayed on the payload (field id).
		/// </summary>
		/// <value>
		/// An artifact id of a field to be displayed on the payload (field id).
		/// </value>
		public int? PayloadFieldArtifactID { get; set; }

		/// <summary>
		/// Gets or sets artifact id of a field used as a unit widget for a thread view (field id).
		/// </summary>
		/// <value>
		/// An artifact id of a dispalyed field for a thread view (field id).
		/// </value>
		public int? DisplayFieldArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the artiact id of a field used as a thread view (field id).
		/// </summary>
		/// <value>
		/// An artifact of id of a grouped field for a thread view (field id).
		/// </value>
		public int? GroupDefinitionFieldArtifactID { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether a manual rerun is enabled.
		/// </summary>
		/// <value>
		/// A value indicating whether a manual rerun is enabled.
		/// </value>
		public bool IsManualRerun { get; set; }

		/// <summary>
		/// Gets or sets an artifact id of dashboard.
		/// </summary>
		/// <value>
		/// An artifact id of dashboard.
		/// </value>
		public int? DashboardArtifactID { get; set; }
	}
}
