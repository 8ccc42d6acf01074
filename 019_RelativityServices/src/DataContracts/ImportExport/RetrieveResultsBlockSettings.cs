namespace Relativity.Services.DataContracts.ImportExport
{
    /// <summary>
    /// Represents settings for retrieving a result block
    /// </summary>
    public class RetrieveResultsBlockSettings
    {
        /// <summary>
        /// Gets or sets the number of records to retrieve in a result block
        /// </summary>
        public int NumberOfRecordsToRetrieve { get; set; }

        /// <summary>
        /// Gets or sets the maximum number of characters that can be returned for a
        /// long text field.
        /// </summary>
        public int MaximumNumberOfCharactersForLongText { get; set; }
    }
}
