namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Calculates a job's statistics from its totals and the samples saved so far.
	/// </summary>
	internal interface IStatisticsCalculator
	{
		int Count { get; }

		TransferStatistics Calculate(ITransferStatistics previousStatistics);

		void Save(ITransferStatistics statistics);

		void Clear();
	}
}
