using System.Collections.Generic;

namespace Relativity.Transfer
{
    /// <summary>
    /// This is old validation
    /// </summary>
    public interface IPathValidator
    {
        /// <summary>
        /// Checks one path and returns the outcome.
        /// </summary>
        PathValidationResult Validate(TransferPath transferPath);

        /// <summary>
        /// Checks a set of search paths against one target path; it returns nothing.
        /// </summary>
        void Validate(IEnumerable<string> searchPaths, string targetPath);
    }
}
