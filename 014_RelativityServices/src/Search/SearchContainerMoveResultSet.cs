namespace Relativity.Services.Search
{
    using Relativity.Services.Result;
    /// <summary>
    /// Mass Movement Result of Saved Search Folders
    /// </summary>
    public class SearchContainerMoveResultSet : MassProcessResultSetBase
    {
        /// <summary>
        /// Total Operations.
        /// </summary>
        public override int TotalOperations { get; set; }
    }
}
