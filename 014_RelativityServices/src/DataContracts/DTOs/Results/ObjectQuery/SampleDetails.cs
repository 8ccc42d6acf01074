namespace Relativity.Services.DataContracts.DTOs.Results.ObjectQuery
{
    /// <summary>
    /// All members may be absent. The two sizes are nullable and Token is a string, so a null means
    /// "not reported", not zero.
    /// </summary>
    public class SampleDetails
    {
        /// <summary>
        /// Total number of record returned.
        /// </summary>
        public int? SampleSize { get; set; }
        
        /// <summary>
        /// Total number of record in universe.
        /// </summary>
        public int? UniverseSize { get; set; }
        
        /// <summary>
        /// Random number generated while executing workspace query.
        /// </summary>
        public string Token { get; set; }
    }
}
