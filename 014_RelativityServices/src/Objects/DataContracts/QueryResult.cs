namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents the result rows returned from a single Object query request.
	/// </summary>
	public class QueryResult
	{
		/// <summary>
		/// Gets or sets the query total result count. Returned always if the 'IncludeIDWindow' property on the request is set to 'true' (default is false). Otherwise it will be equal to -1 and the query will return only the results size of 'QueryMaximumResults'.
		/// </summary>
		[SuppressMessage(
			"Microsoft.Naming",
			"CA1720:IdentifiersShouldNotContainTypeNames",
			MessageId = "int",
			Justification = "Modifying the name would introduce a breaking change.")]
		public int TotalCount { get; set; }

		/// <summary>
		/// Gets or sets the offsetting is actually performed in a post-processing step taking place after the FIRST QUERY PHASE (finding rows for search) and SECOND QUERY PHASE (populating the results).
		/// </summary>
		public int CurrentStartIndex { get; set; }

		/// <summary>
		/// Gets or sets count of Objects returned by the query.
		/// </summary>
		public int ResultCount { get; set; }

		/// <summary>
		/// The type information describing every row in Objects. It is the full ObjectType, with a
		/// Guids list, rather than a ref.
		/// </summary>
		public ObjectType ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the rows returned by the query.
		/// </summary>
		public List<RelativityObject> Objects { get; set; } = new List<RelativityObject>();

		/// <summary>
		/// Gets or sets the IDS OF THE ARTIFACTS BEING RETURNED - THIS IS optional BASED ON "PARAMETERS.INCLUDEIDWINDOW". AND ALWAYS RETURNED IF SPECIFIED THIS WILL SPIKE SEARCH SPEED BY RE-USING THE EXACT SAME PRIMARY KEY DTSEARCH RESULTS INSTEAD OF HAVING DTSEARCH RE-SEARCH THE ENTIRE INDEX FOR THE SAME EXACT SEARCH QUERY - IT DOESN'T HURT TO SPECIFY THIS ON THE FIRST CALL TO GET OBJECTS IN CASE YOU NEED TO PAGE UNLESS YOU GET TOO MANY OBJECTS AND YOU'RE CONCERNED ABOUT PERFORMANCE.
		/// </summary>
		public List<int> IDWindow { get; set; } = new List<int>();

		/// <summary>
		/// Gets or sets list of rank of the Artifascts in the Idwindow list ordered by the same way this series is ordered.
		/// </summary>
		public List<double?> RankWindow { get; set; } = new List<double?>();

		/// <summary>
		/// Gets or sets the sample details in response of SampleParameters in query request.
		/// </summary>
		public SampleDetails SampleDetails { get; set; }

		/// <summary>
		/// Gets or sets field that is returned when traversing over many-to-many field boundaries from one object type to something else.
		/// </summary>
		public Field RelationalField { get; set; }
	}
}
