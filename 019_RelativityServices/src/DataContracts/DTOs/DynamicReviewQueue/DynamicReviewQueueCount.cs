namespace Relativity.Services.DataContracts.DTOs.DynamicReviewQueue
{
	using System.Collections.Generic;

	/// <summary>
	/// Represents document count and choice count details on a given REDQ.
	/// </summary>
	public class DynamicReviewQueueCount
	{
		/// <summary>
		/// Gets or sets the dynamic rdeview queue status id.
		/// </summary>
		public int StatusID { get; set; }

		/// <summary>
		/// Gets or sets the dynamic rdeview queue status description.
		/// </summary>
		public string StatusDescription { get; set; } = ""; // can't be null

		/// <summary>
		/// Gets or sets a dictionary of the number of documents categorized by review choice.
		/// </summary>
		public Dictionary<int, int> ChoiceCount { get; set; } = new Dictionary<int, int>();  // can't be null

		/// <summary>
		/// Gets or sets a value indicating whether this queue is complete.
		/// </summary>
		public bool ReviewCompleted { get; set; }

		/// <summary>
		/// Gets or sets the documents to review count.
		/// </summary>
		public int TotalCount { get; set; }
	}
}
