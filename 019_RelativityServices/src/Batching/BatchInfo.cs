/*
 * Describes one batch, with its nullable assigned user ID and status, and flags telling which
 * check-out, check-in and reassignment actions apply.
 */
namespace Relativity.Services.Batching
{
	public class BatchInfo
	{
		public int BatchID { get; set; }

		public int? AssignedToUserID { get; set; }

		public string BatchName { get; set; }

		public BatchStatus BatchSatus { get; set; }

		public bool CanCheckoutToSelf { get; set; }

		public bool CanCheckoutForOtherUser { get; set; }

		public bool CanCheckin { get; set; }

		public bool CanReassignToOtherUser { get; set; }

		public bool CanReassignToSelf { get; set; }

		public bool HasUserCheckedOutOtherBatch { get; set; }
	}
}
