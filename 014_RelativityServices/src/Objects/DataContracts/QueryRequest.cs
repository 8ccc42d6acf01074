namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using Relativity.Services.Search;

	/// <summary>
	/// Describes the naming conventions as they relate to software terminology.
	/// </summary>
	public class QueryRequest
	{
		/// <summary>
		/// Describes the specific Object Type of single or multiple single or multiple choice FIELD or OBJECT FIELD (including the Mutli-object system case type field (field two of the case type object).
		/// IF (SQL WHERE) CLAUSE.
		/// </summary>
		public string Condition { get; set; }

		/// <summary>
		/// Gets or sets allows for fields to specified on the object type result as well as additional properties. The Artifact ID and Name are already included in the response.
		/// </summary>
		public IEnumerable<FieldRef> Fields { get; set; } = new List<FieldRef>();

		/// <summary>
		/// Gets or sets if utilizing MULTI OBJECT or Multiple Single Choice other Relativity Objects FIELD relational selection. (In this case you will need to specify the Relational Field (which really is a multi-field query).
		/// </summary>
		public FieldRef RelationalField { get; set; }

		/// <summary>
		/// Gets or sets results set SLIMMING PORTION OF THE Query (SQL SELECT).
		/// </summary>
		public string RowCondition { get; set; }

		/// <summary>
		/// Gets or sets allows for LEVERAGING THE VARIOUS Relativity DTSEARCH VARIANTS such as SEARCH PROVIDERS AND ANALYTICS INDEXES.
		/// </summary>
		public SearchProviderCondition SearchProviderCondition { get; set; }

		/// <summary>
		/// Gets or sets the sort parameters for the ordering of the objects within the result set. A sort instance defines the sort rule's order, the sort specification and field identifier.
		/// </summary>
		public IEnumerable<Sort> Sorts { get; set; } = new List<Sort>();

		/// <summary>
		/// Gets or sets this parameter determines how to sample the objects resulting from the query phase. Sampling can be used to create small and managable sub-sets of the query results (enhanced for speed by not retrieving all the objects returned by the query). Definition of the SampleParameters is optional. If SampleParameters are not provided no sampling takes place.
		/// </summary>
		public SampleParameters SampleParameters { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether when THIS VALUE IS SET to TRUE THEN THE ARTIFACTIDS OF SEARCH RESULTS ARE RETURNED IN THE OUTPUT VALUE IDWINDOW. (THIS CAN BE USED TO RE-RUN THE SAME EXACT SEARCH USING THE WILLBEEXECUTEDWIDTHID PARAMETER IN THE F WHICH CAN SPIKE SEARCH PERFORMANCE SINCE DOC ARTIFACTIDS WON'T HAVE TO BE RE-EXECUTED USING DT SEARCH).
		/// </summary>
		public bool? IncludeIDWindow { get; set; }

		/// <summary>
		/// Gets or sets if IncludeNameInQueryResult is set to true then return name field for each artifact.
		/// </summary>
		public bool? IncludeNameInQueryResult { get; set; }

		/// <summary>
		/// Gets or sets to define a special kind of ORDER BY used with DT SEARCH free-text SEARCH ONLY (below are the values):
		///
		///  ItemID = 0,
		///  Absolute = 1,.
		///  Similarity = 2,
		///  Proximity = 3,
		///  Chronological = 4,
		///  Reverse_Chronological = 5,
		///  Alphabetical = 6,
		///  Reverse_Alphabetical = 7,
		/// </summary>
		public SortEnum? RankSortOrder { get; set; }

		/// <summary>
		/// Gets or sets sets the query hint applied to the SELECT statement.
		/// </summary>
		public string QueryHint { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether a value indicating whether this is a query against
		/// a saved search or view. If FALSE, an existing saved search or view was executed in
		/// Relativity and the EXECUTINGSAVEDSEARCHID parameter refers to the artifact ID of the saved search and the PARAMETERS are not used since an existing saved search object was exchanged, otherwise, if TRUE, a transient saved search object was created with the CONDITION/PARAMETERS and used to execute the search. Careful use of adhoc queries should be enforced for F1 customers.
		/// </summary>
		public bool? IsAdhocQuery { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether convert numeric values to strings on read operation.
		/// </summary>
		[SuppressMessage("Microsoft.Naming",
			"CA1704: Identifiers should be spelled correctly",
			MessageId = "Conver",
			Justification = "This is a kepler contract")]
		public bool? ConvertNumberFieldValuesToString { get; set; }

		/// <summary>
		/// Gets or sets only if executing a pre-existing SAVED SEARCH SAVED IN THE DATABASE this is the ARTIFACTID of the SAVED SEARCH TO BE EXECUTED.
		/// </summary>
		public int? ExecutingSavedSearchID { get; set; }

		/// <summary>
		/// Gets or sets the ONLY IF EXECUTING A PRE-EXISTING VIEW SAVED IN THE DATABASE THIS IS THE ARTIFACTID OF the view TO BE EXECUTED.
		/// </summary>
		public int? ExecutingViewID { get; set; }

		/// <summary>
		/// Gets or sets the object type being queried.
		/// </summary>
		public ObjectTypeRef ObjectType { get; set; }

		/// <summary>
		/// Gets or sets SpecialActiveArtifactID is a special ID that will always be first in the Object result (if set) IT IS USED NO WHERE ELSE - ONLY IT WILL BE RETURNED FIRST IN THE FOR THE F RESULTS.
		/// </summary>
		public int? ActiveArtifactID { get; set; }

		/// <summary>
		/// Gets or sets Represent the max characters should be returned for Long Text or Fixed Length Text values.
		/// </summary>
		public int? MaxCharactersForLongTextValues { get; set; }

		/// <summary>
		/// Gets or sets the behaviour for the long text values returned in the result.
		/// </summary>
		public LongTextBehavior LongTextBehavior { get; set; }
	}
}
