namespace Relativity.Transfer
{
	/// <summary>
	/// Defines a mechanism for checking the publish eligibility of a transfer statistics.
	/// </summary>
	internal interface ITransferStatisticsPublisherGuard
	{
		/// <summary>
		/// Checks the publish eligibility of a given statistics.
		/// </summary>
		/// <param name="statisticsToBePublished">
		/// The statistics to be checked for publish eligibility.
		/// </param>
		/// <returns>
		/// Value <c>true</c> means the statistics can be published.
		/// Otherwise, value <c>false</c> is returned, e.g. when an invalid statistics is detected.
		/// </returns>
		bool CanPublish(ITransferStatistics statisticsToBePublished);
	}
}
