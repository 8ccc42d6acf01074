namespace Relativity.Services.DataContracts.DTOs.DynamicReviewQueue
{
    using System;

    /// <summary>
    /// Represents choice counts on a set of documents to review.
    /// </summary>
    [Serializable]
    public class DynamicReviewQueueChoiceCount
    {
        /// <summary>
        /// Gets or sets the selected choice id on a document in the queue.
        /// </summary>
        public int? ChoiceID { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether a queue document has been "outside coded"
        /// that is, reviewed but the selected choice is not in the queue.
        /// </summary>
        public bool IsOutsideCoded { get; set; }

        /// <summary>
        /// Gets or sets the total number of documents with a particular selected choice.
        /// </summary>
        public int TotalCount { get; set; }

        /// <summary>
        /// Gets or sets a value indicating if the documents are part of a family.
        /// </summary>
        public bool AreFamilyDocuments { get; set; }
    }
}
