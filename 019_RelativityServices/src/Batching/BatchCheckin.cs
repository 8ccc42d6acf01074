/*
 * Carries a batch check-in status, coded as Pending = 1 or Complete = 2.
 */
namespace Relativity.Services.Batching
{
	public class BatchCheckin
	{
		public BatchCheckinStatus CheckinStatus { get; set; }

		public enum BatchCheckinStatus
		{
			Pending = 1,
			Complete = 2
		}
	}
}
