/*
 * Holds the minimum batch size and the minute interval for automatic batch creation.
 */
namespace Relativity.Services.Batching
{
	using Relativity.Services.Objects.DataContracts;

	public class AutoBatchSettings
	{
		public int MinimumBatchSize { get; set; }

		public int AutoCreateRateInMinutes { get; set; }
	}
}
