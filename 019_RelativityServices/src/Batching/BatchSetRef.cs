/*
 * Refers to a batch set by artifact ID and name.
 */
namespace Relativity.Services.Batching
{
	public class BatchSetRef
	{
		public int ArtifactID { get; set; }

		public string Name { get; set; }
	}
}
