namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents a reference to a real instance of the search index object in Relativity.,
	/// </summary>
	public class SearchIndexRef : IHasArtifactID, IHasIdentifyingInformation, IHasName
	{
		/// <summary>
		/// Gets or sets the unique id of the object (Artifact ID).
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		public string Name { get; set; }
	}
}
