namespace Relativity.Services.Review.DynamicReviewQueue
{
	using global::Relativity.Services;

	/// <summary>
	/// Represents a reference to a Dynamic Review Queue.
	/// </summary>
	public class DynamicReviewQueueRef
	{
		/// <summary>
		/// Gets or sets the artifact id of a Dynamic Review Queue object.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of Dynamic Review Queue object
		/// </summary>
		public string Name { get; set; }
	}
}
