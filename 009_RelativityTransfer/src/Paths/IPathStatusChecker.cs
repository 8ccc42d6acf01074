namespace Relativity.Transfer.Paths
{
	/// <summary>
	/// Tells whether a path status ends the path's transfer or lets it be retried.
	/// </summary>
	public interface IPathStatusChecker
	{
		bool IsCompleted(TransferPathStatus status);

		bool IsRetrayable(TransferPathStatus status);
	}
}
