namespace Relativity.Services.Review.DynamicReviewQueue
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>
	/// Represents the state of the reviewer's next document assigned to them.
	/// </summary>
	[Serializable]
	public class DynamicDocumentReviewState : ReviewerStatus
	{
		/// <summary>
		/// Gets or sets the artifact identifier of the assigned document the reviewer is currently looking at.
		/// </summary>
		public int? AssignedDocumentArtifactID
		{
			// Returns the first assigned ID, or null when the list is null or empty; for example
			// [42, 57] yields 42.
			get { return this.AssignedDocumentArtifactIDs?.Count > 0 ? this.AssignedDocumentArtifactIDs?.First() : null; }
			// The setter ignores its value so that deserializing the property does not fail; the
			// value always comes from AssignedDocumentArtifactIDs.
			set
			{
			}
		}

		/// <summary>
		/// Gets or sets the list of Document ArtifactIDs currently assigned to the reviewer by query,
		/// which may contain more than one document if the REDQ is amongst documents.
		/// </summary>
		public List<int> AssignedDocumentArtifactIDs { get; set; }

		/// <summary>
		/// Gets or sets the status id of the assigned document.
		/// </summary>
		public int DynamicReviewStatusID { get; set; }

		/// <summary>
		/// Gets or sets the string version of the context status.
		/// </summary>
		public string StatusName { get; set; }
	}
}
