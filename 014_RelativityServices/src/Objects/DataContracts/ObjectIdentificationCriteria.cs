namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;
	using Relativity.Services.Search;

	/// <summary>
	/// Describes an object type as well as either a query or many-to-many relational selection to identify objects of that particular type.
	/// </summary>
	[SuppressMessage(
		"Microsoft.Naming",
		"CA1720:IdentifiersShouldNotContainTypeNames",
		MessageId = "objectType",
		Justification = "This type represents object identification criteria, in which the object type is necessary information.")]
	public class ObjectIdentificationCriteria
	{
		/// <summary>
		/// Gets or sets the IF (SQL WHERE) CLAUSE.
		/// </summary>
		public string Condition { get; set; }

		/// <summary>
		/// Gets or sets only if utilizing multi-object or multi-choice field relational selection a. In this case you will need to specify the Relational Field (which really is a multi-field query).
		/// </summary>
		public FieldRef RelationalField { get; set; }

		/// <summary>
		/// Gets or sets the result set slimming portion of the Query (SQL SELECT).
		/// </summary>
		public string RowCondition { get; set; }

		/// <summary>
		/// Gets or sets the structure to leverage the various Relativity dtSearch variants such as Search Providers and Analytics indexes.
		/// </summary>
		public SearchProviderCondition SearchProviderCondition { get; set; }

		/// <summary>
		/// Gets or sets sets the query hint applied to the SELECT statement.
		/// </summary>
		public string QueryHint { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this is a query against a saved search or view.
		/// False: an existing saved search or view was executed. True: a transient saved search object was created with the Condition/Parameters and used to execute the search.
		/// </summary>
		public bool IsAdhocQuery { get; set; }

		/// <summary>
		/// Gets or sets only if executing a pre-existing SavedSearch saved in the database this is the artifactID of the saved search to be executed.
		/// </summary>
		public int? ExecutingSavedSearchID { get; set; }

		/// <summary>
		/// Gets or sets only if executing a pre-existing View saved in the database this is the artifactID of the view to be executed.
		/// </summary>
		public int? ExecutingViewID { get; set; }

		/// <summary>
		/// Gets or sets the object type being queried.
		/// </summary>
		public ObjectTypeRef ObjectType { get; set; }
	}
}
