namespace Relativity.Transfer.Paths
{
	/// <summary>
	/// Maps a path status to the one the configuration makes of it.
	/// </summary>
	internal interface IPathStatusResolver
	{
		TransferPathStatus Resolve(TransferPathStatus pathStatus);
	}
}
