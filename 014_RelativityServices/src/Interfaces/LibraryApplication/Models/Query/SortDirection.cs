namespace Relativity.Services.Interfaces.LibraryApplication.Models.Query
{
    /// <summary>
    /// Specifies the sort direction.
    /// </summary>
    public enum SortDirection
    {
        /// <summary>
        /// Ascending.
        /// </summary>
        Ascending = 0,

        /// <summary>
        /// Descending.
        /// </summary>
        Descending = 1,
    }
}
