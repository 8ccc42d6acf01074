namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Calculates the totals of a job's paths.
	/// </summary>
	internal interface IStatisticsTotalsCalculator
	{
		IStatisticsTotals Calculate();
	}
}
