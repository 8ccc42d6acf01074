namespace Relativity.Services.DataContracts.DTOs.DynamicReviewQueue
{
    using System;

    using Relativity.Services.Objects.DataContracts;

    /// <summary>
    /// Represents a row in the dynamic review queue table.
    /// </summary>
    [Serializable]
    public class DynamicReviewQueueDocument
    {
        /// <summary>
        /// Gets or sets the document artifact id.
        /// </summary>
        public int DocumentArtifactID { get; set; }

        /// <summary>
        /// Gets or sets the rank on the document for the sort order.
        /// </summary>
        public float? Rank { get; set; }

        /// <summary>
        /// Gets or sets the order of the document in the queue.
        /// </summary>
        public int Order { get; set; }

        /// <summary>
        /// Gets or sets the conceptual or categorization category on a document.
        /// </summary>
        public int? Category { get; set; }

        /// <summary>
        /// Gets or sets the dynamic review queue status, which represents where in the workflow a particular document is.
        /// </summary>
        public int Status { get; set; }

        /// <summary>
        /// Gets or sets the selected choice identifier, for documents that were coded by the reviewer.
        /// </summary>
        public int? SelectedChoiceID { get; set; }

        /// <summary>
        /// Gets or sets the assigned user's identifier, for documents that are in "In Progress" status.
        /// </summary>
        public int? AssignedUserID { get; set; }

        /// <summary>
        /// Gets or sets the timesteamp describing when the document's review started.
        /// </summary>
        public DateTime? ReviewStartedTimestamp { get; set; }

        /// <summary>
        /// Gets or sets the timestamp describing when the document's review completed.
        /// </summary>
        public DateTime? ReviewedTimestamp { get; set; }

        /// <summary>
        /// Gets or sets the session artifact identifier indicating a review that the document belongs to.
        /// </summary>
        public int? ReviewSessionID { get; set; }

        /// <summary>
        /// Gets or sets the lead document's artifact identifier, for queue items that are part of a family.
        /// </summary>
        public int? LeadDocumentID { get; set; }

        /// <summary>
        /// Gets or sets the item's order within its family.
        /// </summary>
        public int? FamilyOrder { get; set; }

        /// <summary>
        /// Gets or sets a unique number to represent the order in which a document was marked in progress by the reviewer.
        /// This can be used to uniquely identify a given document, even if multiple other documents have the same timestamp.
        /// </summary>
        public long ReviewOrder { get; set; }
    }
}
