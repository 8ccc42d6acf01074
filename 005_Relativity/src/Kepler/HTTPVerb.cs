namespace Relativity.Kepler
{
    /// <summary>
    /// Represents an Http verb
    /// </summary>
    public enum HTTPVerb
    {
        /// <summary>
        /// Http GET verb
        /// </summary>
        GET,

        /// <summary>
        /// Http POST verb
        /// </summary>
        POST,

        /// <summary>
        /// Http PUT verb
        /// </summary>
        PUT,

        /// <summary>
        /// Http DELETE verb
        /// </summary>
        DELETE,

        /// <summary>
        /// Http PATCH verb
        /// </summary>
        PATCH
    }
}
