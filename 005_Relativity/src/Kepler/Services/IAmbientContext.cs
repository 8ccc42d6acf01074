namespace Relativity.Kepler.Services
{
    /// <summary>
    /// Ambient service context
    /// </summary>
    public interface IAmbientContext
    {
        /// <summary>
        /// Gets or sets the Application ID.
        /// </summary>
        /// <value>
        /// The Application ID.
        /// </value>
        string ApplicationID { get; set; }

        /// <summary>
        /// Gets or sets the device ID.
        /// </summary>
        /// <value>
        /// The device ID.
        /// </value>
        string DeviceID { get; set; }
    }
}
