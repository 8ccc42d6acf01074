namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Represents the readiness state of an upgraded REST API hosting instance.
    /// </summary>
    public enum ReadinessState
    {
        /// <summary>
        /// The newly upgraded REST API hosting instance is applied. The <see cref="ReadinessState"/> is considered ready.
        /// </summary>
        Ready,

        /// <summary>
        /// Waiting on additional services to complete application installation. The <see cref="ReadinessState"/> is considered pending.
        /// </summary>
        Pending,

        /// <summary>
        /// An underlying application dependency has been upgraded, thus the REST API is considered out of date. The <see cref="ReadinessState"/> is considered unready.
        /// </summary>
        OutOfDate,

        /// <summary>
        /// Endpoint information is unavailable. The <see cref="ReadinessState"/> is considered unready.
        /// </summary>
        Unavailable,
    }
}
