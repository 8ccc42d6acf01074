/*
 * Wraps a list of dynamic review queues as one result object. The list stays null until it is
 * assigned.
 */
using System.Collections.Generic;
using Relativity.Services.DataContracts.DTOs.ItemListView;

namespace Relativity.Services.DataContracts.DTOs.Results
{
	public class DynamicReviewQueueResultSet
	{
		public List<Review.DynamicReviewQueue.DynamicReviewQueue> DynamicReviewQueues { get; set; }
	}
}
