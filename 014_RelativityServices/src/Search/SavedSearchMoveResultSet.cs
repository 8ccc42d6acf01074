namespace Relativity.Services.Search
{
    using Relativity.Services.Result;
    /// <summary>
    /// Mass Movement Result of Saved Searches
    /// </summary>
    public class SavedSearchMoveResultSet : MassProcessResultSetBase
    {
        /// <summary>
        /// Total Operations.
        /// </summary>
        public override int TotalOperations { get; set; }
    }
}
