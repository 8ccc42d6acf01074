namespace Relativity.Services.DataContracts.DTOs.DynamicReviewQueue
{
	using System;

	/// <summary>
	/// Represents statistics about a queue that has relational fields on it.
	/// </summary>
	[Serializable]
	public class RelationalReviewStatistics
	{
		/// <summary>
		/// Gets or sets the number of families in a relational review.
		/// </summary>
		public int FamilyCount { get; set; }

		/// <summary>
		/// Gets or sets the average number of documents in each family.
		/// </summary>
		public double AverageFamilySize { get; set; }

		/// <summary>
		/// Gets or sets the size of the largest family in the review.
		/// </summary>
		public int MaxFamilySize { get; set; }

		/// <summary>
		/// Gets or sets the family size of the family that reflects the 25th percentile of all families (i.e., size at position 1 in the lowest quartile).
		/// </summary>
		public int TwentyFifthPercentileSize { get; set; }

		/// <summary>
		/// Gets or sets the family size of the family that reflects the 50th percentile of all families (i.e., size at position 2 or the 2nd quartile).
		/// </summary>
		public int FiftiethPercentileSize { get; set; }

		/// <summary>
		/// Gets or sets the family size of the family that reflects the 75th percentile of all families (i.e., size at position 3 of the 3rd quartile).
		/// </summary>
		public int SeventyFifthPercentileSize { get; set; }

		/// <summary>
		/// Gets or sets the number of documents that have not been reviewed inside a family.
		/// </summary>
		public int AbandonedDocumentsCount { get; set; }
	}
}
