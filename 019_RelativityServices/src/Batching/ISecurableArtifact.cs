namespace Relativity.Services.Batching
{
	/// <summary>
	/// A member of a batch set the caller may not see: Secure clears what identifies it.
	/// </summary>
	public interface ISecurableArtifact
	{
		bool IsSecured { get; set; }

		void Secure();
	}
}
