/*
 * Abstracts deleting a single file identified by its path string.
 */
namespace Relativity.Transfer
{
    internal interface IFileRemover
    {
        #region Methods

        void RemoveFile(string path);

        #endregion Methods
    }
}
