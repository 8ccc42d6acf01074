using Aspera.Transfer;

namespace Relativity.Transfer.Aspera.Paths
{
	/// <summary>
	/// Instances of this interface resolve <see cref="TransferPathStatus" /> from Aspera native statistic information.
	/// </summary>
	internal interface IAsperaPathStatusResolver
	{
		/// <summary>
		/// Resolves <see cref="TransferPathStatus" /> from Aspera's file stats.
		/// </summary>
		/// <param name="statistics">Native Aspera file stats.</param>
		/// <returns><see cref="TransferPathStatus" />.</returns>
		TransferPathStatus Resolve(FileStats statistics);
	}
}
