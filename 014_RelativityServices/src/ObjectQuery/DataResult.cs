/*
 * Holds one page of object query results. Alongside the results it carries counts, the start
 * index, previous and next page strings and a query token, plus optional sample details, an id
 * window and a rank window. ResultCount and TotalResultCount are kept separately, so a page can
 * hold fewer items than the full result.
 */
using System;
using Relativity.Services.DataContracts.DTOs.Results.ObjectQuery;


using Relativity.Services.Field;

namespace Relativity.Services.ObjectQuery
{
	public class DataResult
	{
		public int WorkspaceId { get; set; }
		public string ArtifactTypeName { get; set; }
		public int ArtifactTypeId { get; set; }
		public Guid[] ArtifactTypeGuids { get; set; }
		public int ResultCount { get; set; }
		public int TotalResultCount { get; set; }
		public int CurrentStartIndex { get; set; }

		public string PreviousPage { get; set; }

		public string NextPage { get; set; }
		public string QueryToken { get; set; }

		public SampleDetails Sample { get; set; }
		public QueryDataItemResult[] DataResults { get; set; }
		public int[] Window { get; set; }
		public double?[] RankWindow { get; set; }
		public FieldRef Includes { get; set; }
	}
}
