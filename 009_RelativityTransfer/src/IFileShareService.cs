namespace Relativity.Transfer
{
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    using Relativity.Transfer.Dto;

    /// <summary>
    ///     Retrieve details about a list of file system paths.
    /// </summary>
    /// <!-- Warning: do not make any breaking changes to this interface, as it is used by external developers -->
    public interface IFileShareService
    {
        /// <summary>
        /// Method checks if specified path in file share exists
        /// </summary>
        /// <param name="path">path to be verified</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns true if path exists</returns>
        Task<bool> ItemExistsAsync(string path, CancellationToken token);

        /// <summary>
        /// Method checks if specified paths in file share exist
        /// </summary>
        /// <param name="paths">list of paths to be verified</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns true if all paths exist</returns>
        Task<bool> ItemsExistAsync(IEnumerable<string> paths, CancellationToken token);

        /// <summary>
        /// Check whether a directory is empty. For remote paths mappings will be verified according to instance settings before callling file share api.
        /// </summary>
        /// <param name="path">path to be verified</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns true if a directory is empty</returns>
        Task<bool> DirectoryEmptyAsync(string path, CancellationToken token);

        /// <summary>
        /// Method returns file share item for given path. For remote paths mappings will be verified according to instance settings before callling file share api.
        /// </summary>
        /// <param name="path">path for which file share item must be returned</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns file share item for specified path</returns>
        Task<FileShareItem> GetFileShareItemAsync(string path, CancellationToken token);


        /// <summary>
        /// Method returns file share item for given paths.
        /// </summary>
        /// <param name="directories">directory paths for file share item must be retrieved</param>
        /// <param name="files">file paths for which file share item must be retrieved</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns file share items consisting of folders and files in one collection</returns>
        Task<IEnumerable<FileShareItem>> GetFileShareItemsAsync(IEnumerable<string> directories, IEnumerable<string> files, CancellationToken token);

        /// <summary>
        /// This method can be used to browse windows and unix directories
        /// </summary>
        /// <param name="path">path to a unix or windows directory to be enumerated</param>
        /// <param name="page">specifies the page to be returned</param>
        /// <param name="pageSize">specifies the number of entries to be returned per page</param>
        /// <param name="enumerateMax">specifies the number of directories to enumerate [performance enhancement]</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns directory attributes as a dictionary of key-value pairs, contents of a directory as files and folders</returns>
        Task<BrowseDirectoryResponseDto> BrowseDirectoryAsync(string path, int page, int pageSize, int enumerateMax, CancellationToken token);

        /// <summary>
        /// Attributes are returned for a given item including capacity, used space, existence boolean, mode, type, creation, access, write time as a dictionary
        /// </summary>
        /// <param name="path">path for which attributes must be retrieved</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        /// <returns>Returns a dictionary of attributes</returns>
        Task<QueryPropertiesResponseDto> GetItemAttributesAsync(string path, CancellationToken token);

        /// <summary>
        /// Deletes specified directories
        /// </summary>
        /// <param name="paths">list of paths of directories to be deleted</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        Task DeleteDirectoriesAsync(IEnumerable<string> paths, CancellationToken token);

        /// <summary>
        /// Deletes specified files
        /// </summary>
        /// <param name="paths">list of paths of files to be deleted</param>
        /// <param name="token">The cancellation token to cancel operation.</param>
        Task DeleteFilesAsync(IEnumerable<string> paths, CancellationToken token);
    }
}
