namespace Relativity.Services.Review.DynamicReviewQueue
{
	using DataContracts.DTOs;

	/// <summary>
	/// Settings of one dynamic review queue; the nullable IDs may be absent, while DynamicReviewID,
	/// status and view ID are always present.
	/// </summary>
	public class DynamicReviewQueue
	{
		/// <summary>
		/// Gets or sets the associated dynamic review identifier.
		/// </summary>
		public int DynamicReviewID { get; set; }

		/// <summary>
		/// Gets or sets the review field id.
		/// </summary>
		public int? ReviewFieldArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the context status id.
		/// </summary>
		public int DynamicReviewStatusID { get; set; }

		/// <summary>
		/// Gets or sets the string version of the context status.
		/// </summary>
		public string StatusName { get; set; }

		/// <summary>
		/// Gets or sets the status callback url associated with the REDQ.
		/// </summary>
		public string StatusCallbackUrl { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether a review allows for the use of outside coding.
		/// </summary>
		public bool AllowOutsideCoded { get; set; }

		/// <summary>
		/// Gets or sets the associated document view id.
		/// </summary>
		public int AssociatedViewID { get; set; }

		/// <summary>
		/// Gets or sets the related field artifact ID;
		/// </summary>
		public int? RelatedFieldArtifactID { get; set; }
	}
}
