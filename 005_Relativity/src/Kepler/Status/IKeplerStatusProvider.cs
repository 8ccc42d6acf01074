using System.Collections.Generic;

namespace Relativity.Kepler.Status
{
    /// <summary>
    /// This is the kepler status provider that returns a Dictionary of
    /// key value pairs about the kepler instance
    /// </summary>
    public interface IKeplerStatusProvider
    {
        /// <summary>
        /// The GetKeplerStatus that returns a Dictionary of key value pairs.
        /// </summary>
        /// <param name="queryString">
        /// The query string is just a single string.
        /// </param>
        /// <returns>
        /// A Dictionary of string key and object values that defien the state of
        /// the kepler instance.
        /// </returns>
        Dictionary<string, object> GetKeplerStatus(string queryString = "");
    }
}
