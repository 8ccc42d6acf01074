namespace Relativity.Services.Batching
{
	/// <summary>
	/// An object stored as an artifact, identified by its artifact ID.
	/// </summary>
	public interface IArtifact
	{
		int ArtifactID { get; set; }
	}
}
