/*
 * One queried item: its ids and guids, identifier text, type details, parent and workspace ids,
 * and its field values as an array.
 */
using System;

namespace Relativity.Services.ObjectQuery
{
	public class DataItemResult
	{
		public int ArtifactId { get; set; }
		public Guid[] ArtifactGuids { get; set; }
		public string TextIdentifier { get; set; }
		public int ArtifactTypeId { get; set; }
		public Guid[] ArtifactTypeGuids { get; set; }
		public string ArtifactTypeName { get; set; }
		public int ParentArtifactId { get; set; }
		public int WorkspaceId { get; set; }
		public DataItemFieldResult[] Fields { get; set; }
	}
}
