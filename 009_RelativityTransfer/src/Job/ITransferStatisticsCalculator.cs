namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Updates a job's statistics for a path's new status.
	/// </summary>
	internal interface ITransferStatisticsCalculator
	{
		void Update(TransferStatistics statistics, TransferPathStatus pathStatus);
	}
}
