namespace Relativity.Transfer.Job
{
	/// <summary>
	/// A job path repository that keeps only counts of the successfully transferred paths.
	/// </summary>
	internal interface IMemorySavingJobTransferPathRepository : IJobTransferPathRepository
	{
		long SuccessfullyTransferredFiles { get; }

		long SuccessfullyTransferredBytes { get; }

		long SuccessfullyTransferredRequestedBytes { get; }
	}
}
