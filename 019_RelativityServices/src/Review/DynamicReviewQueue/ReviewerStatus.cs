namespace Relativity.Services.Review.DynamicReviewQueue
{
	using System;

	/// <summary>
	/// Represents pertinent information about the reviewer and whether they can proceed in the review.
	/// </summary>
	[Serializable]
	public class ReviewerStatus
	{
		/// <summary>
		/// Gets or sets a value indicating whether the user has access to the review.
		/// </summary>
		public bool UserHasAccess { get; set; }
	}
}
