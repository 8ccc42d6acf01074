/*
 * Plain record linking a queue source identifier to an associated view, with an enabled flag.
 */
namespace Relativity.Services.DataContracts.DTOs.ItemListView
{
	public class DynamicReviewQueue
	{
		public int AssociatedViewID { get; set; }

		public int QueueSourceIdentifier { get; set; }

		public bool Enabled { get; set; }
	}
}
