namespace Relativity.Kepler.Services
{
    /// <summary>
    /// Gets or sets how versioning will be handled for the url
    /// </summary>
    public enum VersioningStrategy
    {
        /// <summary>
        /// There is no versioning on the url
        /// </summary>
        None,

        /// <summary>
        /// The versioning takes place in the url
        /// </summary>
        Namespace,
    }
}
