/*
 * Names a batch set's data source; Secure blanks it by setting ArtifactID to 0 and Name to empty.
 */
namespace Relativity.Services.Batching
{
	using Relativity.Services.Objects.DataContracts;

	public class DataSource : ISecurableArtifact
	{
		public int ArtifactID { get; set; }

		public bool IsSecured { get; set; }

		public string Name { get; set; }

		public void Secure()
		{
			this.ArtifactID = 0;
			this.Name = string.Empty;
		}
	}
}
