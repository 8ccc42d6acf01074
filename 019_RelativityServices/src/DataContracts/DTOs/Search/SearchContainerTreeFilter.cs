namespace Relativity.Services.DataContracts.DTOs.Search
{
    using System;

    /// <summary>
    /// Contains fields for filter the tree.
    /// </summary>
    public class SearchContainerTreeFilter
    {
        /// <summary>
        /// Gets or sets search text which should fit search container name.
        /// </summary>
        public string SearchText { get; set; }

        /// <summary>
        /// Gets or sets created by user ID by which filter should work.
        /// </summary>
        public int? CreatedById { get; set; }

        /// <summary>
        /// Gets or sets onwer user ID by which  filter should work.
        /// </summary>
        public int? OwnerId { get; set; }

        /// <summary>
        /// Gets or sets created on date by which filter should work.
        /// </summary>
        public DateTime? CreatedFrom { get; set; }

        /// <summary>
        /// Gets or sets last modified user ID by which filter should work.
        /// </summary>
        public int? LastModifiedById { get; set; }

        /// <summary>
        /// Gets or sets last modifed on date by which filter should work.
        /// </summary>
        public DateTime? LastModifiedFrom { get; set; }

        /// <summary>
        /// Gets or sets keywords by which filter should work.
        /// </summary>
        public string Keywords { get; set; }

        /// <summary>
        /// Gets or sets notes by which filter should work.
        /// </summary>
        public string Notes { get; set; }
    }
}
