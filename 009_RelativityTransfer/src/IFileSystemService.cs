using System;
using System.Collections.Generic;
using System.IO;

namespace Relativity.Transfer
{
    /// <summary>
    /// Interface for interacing with file system operations
    /// </summary>
    public interface IFileSystemService
    {
        #region Methods

        /// <summary>
        /// Wrapper for Path.AddTrailingBackSlash method
        /// </summary>
        /// <param name="path">The path to add a trailing back slash. Example: "\\share"</param>
        /// <remarks>
        /// On CIFS (eg SMB), directories use a back slash (So: \). {@link http://www.samba.org/samba/docs/man/manpages-3/smb.conf.5.html#PATHNAMINGCOMMENT}
        /// </remarks>
        /// <returns>The new path with a trailing back slash: \\share\</returns>
        string AddTrailingBackSlash(string path);

        /// <summary>
        /// Wrapper to change the file extension on a local file
        /// </summary>
        /// <param name="path">the source file path</param>
        /// <param name="extension">the target file extension including leading period</param>
        string ChangeExtension(string path, string extension);

        /// <summary>
        /// Combines two paths into one path for local Windows file system, UNC path, or Unix path
        /// </summary>
        /// <param name="path1">left side</param>
        /// <param name="path2">right side</param>
        string Combine(string path1, string path2);

        /// <summary>
        /// Combines a UNC path and a file into one UNC path. Runs Path.Combine tolerant of trailing slash
        /// </summary>
        /// <param name="path1">left side</param>
        /// <param name="path2">right side</param>
        string CombineUnc(string path1, string path2);

        /// <summary>
        /// Wrapper for File.Copy
        /// </summary>
        /// <param name="sourceFile">The file to copy source.</param>
        /// <param name="destinationFile">The file to copy destination.</param>
        /// <param name="overwrite">Overwrite the destination file or not.</param>
        void CopyFile(string sourceFile, string destinationFile, bool overwrite);

        /// <summary>
        /// Wrapper for Directory.CreateDirectory
        /// </summary>
        /// <param name="directory">The directory.</param>
        void CreateDirectory(string directory);

        /// <summary>
        /// Creates a new file stream with read write access.
        /// </summary>
        /// <param name="file">The file.</param>
        FileStream CreateNewFileStreamWithReadWriteAccess(string file);

        /// <summary>
        /// Creates an existing file stream with read access only.
        /// </summary>
        /// <param name="file">The file.</param>
        FileStream CreateOpenFileStreamWithReadOnlyAccess(string file);

        /// <summary>
        /// Wrapper for Directory.Delete
        /// </summary>
        /// <param name="path">The directory path.</param>
        /// <param name="recursive">A value indicating whether to enumerate a directory recursively.</param>
        void DeleteDirectory(string path, bool recursive);

        /// <summary>
        /// Wrapper for File.Delete
        /// </summary>
        /// <param name="file">The file.</param>
        void DeleteFile(string file);

        /// <summary>
        /// Wrapper for Directory.Exists
        /// </summary>
        /// <param name="directory">The directory to check existance for.</param>
        bool DirectoryExists(string directory);

        /// <summary>
        /// Returns all folder items for the specified directory path.
        /// </summary>
        /// <param name="path">The directory path.</param>
        IEnumerable<FolderItem> EnumerateDirectories(string path);

        /// <summary>
        /// Returns an enumerable collection of directory names that match a search pattern, from the specified path and
        /// with specified options.
        /// </summary>
        /// <param name="path">The fully qualified path to search for information.</param>
        /// <param name="searchPattern">The search string to match against names in the path. This parameter can contain a combination of valid literal path and wildcard (* and ?) characters.</param>
        IEnumerable<FolderItem> EnumerateDirectories(string path, string searchPattern);

        /// <summary>
        /// Returns an enumerable collection of directory names that match a search pattern, from the specified path and
        /// with specified options.
        /// </summary>
        /// <param name="path">The fully qualified path to search for information.</param>
        /// <param name="searchPattern">The search string to match against names in the path. This parameter can contain a combination of valid literal path and wildcard (* and ?) characters. The default pattern is whitespace or * (meaning all).</param>
        /// <param name="searchOption">
        /// One of the enumeration values that specifies whether the searchPattern operation should include all subdirectories
        ///  or only the current directory.
        /// </param>
        IEnumerable<FolderItem> EnumerateDirectories(string path, string searchPattern, SearchOption searchOption);

        /// <summary>
        /// Wraps Directory.EnumerateFiles
        /// </summary>
        /// <param name="path">The directory path.</param>
        IEnumerable<FileItem> EnumerateFiles(string path);

        /// <summary>
        /// Wraps Directory.EnumerateFiles
        /// </summary>
        /// <param name="path">The directory path.</param>
        /// <param name="searchPattern">The search pattern.</param>
        IEnumerable<FileItem> EnumerateFiles(string path, string searchPattern);

        /// <summary>
        /// Wraps Directory.EnumerateFiles
        /// </summary>
        /// <param name="path">The directory path.</param>
        /// <param name="searchPattern">The search pattern.</param>
        /// <param name="searchOption">The option on whether to include sub-directories.</param>
        IEnumerable<FileItem> EnumerateFiles(string path, string searchPattern, SearchOption searchOption);

        /// <summary>
        /// Wrapper for File.Exists
        /// </summary>
        /// <param name="file">The file to check existance for.</param>
        bool FileExists(string file);

        /// <summary>
        /// Returns a folder object which wraps a local path on Windows or Unix.
        /// </summary>
        /// <param name="path">The path, Windows or Unix fully qualified name, UNC path, or Unix absolute path.</param>
        FolderItem GetFolderItem(string path);

        /// <summary>
        /// Returns the directory information for the specified path string.
        /// </summary>
        /// <param name="path">The path of a file or directory.</param>
        /// <remarks>
        /// Directory information for path, or null if path denotes a root
        /// directory or is null. Returns System.String.Empty if path does not contain directory information.
        /// </remarks>
        string GetDirectoryName(string path);

        /// <summary>
        /// Returns a file object which wraps a local path on Windows or Unix.
        /// </summary>
        /// <param name="path">The path, Windows or Unix fully qualified name, UNC path, or Unix absolute path.</param>
        FileItem GetFileItem(string path);

        /// <summary>
        /// Wraps Directory.GetFiles
        /// </summary>
        /// <param name="path">The path.</param>
        string[] GetFiles(string path);

        /// <summary>
        /// Wraps Directory.GetFiles
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="searchPattern">The search pattern.</param>
        string[] GetFiles(string path, string searchPattern);

        /// <summary>
        /// Wraps Directory.GetFiles
        /// </summary>
        /// <param name="path">The path.</param>
        /// <param name="searchPattern">The search pattern.</param>
        /// <param name="searchOption">The option on whether to include sub-directories.</param>
        string[] GetFiles(string path, string searchPattern, SearchOption searchOption);

        /// <summary>
        /// Wrapper for File.GetCreationTime
        /// </summary>
        /// <param name="path">The file path.</param>
        DateTime GetFileCreationTime(string path);

        /// <summary>
        /// Wrapper for File.GetLastAccessTime
        /// </summary>
        /// <param name="path">The file path.</param>
        DateTime GetFileLastAccessTime(string path);

        /// <summary>
        /// Wrapper for File.GetLastWriteTime
        /// </summary>
        /// <param name="path">The file path.</param>
        DateTime GetFileLastWriteTime(string path);

        /// <summary>
        /// Wrapper for File.GetLength
        /// </summary>
        /// <param name="path">The file path.</param>
        long GetFileLength(string path);

        /// <summary>
        /// Wrapper for File.GetFileName
        /// </summary>
        /// <param name="file">The file.</param>
        string GetFileName(string file);

        /// <summary>
        /// Wrapper for Path.GetFileNameWithoutExtension
        /// </summary>
        /// <param name="path">The file path.</param>
        string GetFileNameWithoutExtension(string path);

        /// <summary>
        /// Wrapper for Path.GetFullPath
        /// </summary>
        /// <param name="path">The path.</param>
        string GetFullPath(string path);

        /// <summary>
        /// Wrapper for Path.GetPathRoot.
        /// </summary>
        /// <param name="path">the path</param>
        string GetPathRoot(string path);

        /// <summary>
        /// Wrapper for Path.GetTempFileName
        /// </summary>
        string GetTempFileName();

        /// <summary>
        /// Wrapper for Directory.IsDirectoryEmpty
        /// </summary>
        /// <param name="directory">The directory path.</param>
        bool IsDirectoryEmpty(string directory);

        /// <summary>
        /// Wrapper for Path.IsPathRooted
        /// </summary>
        /// <param name="path">The file path.</param>
        bool IsPathRooted(string path);

        /// <summary>
        /// Returns true for UNC paths.
        /// </summary>
        /// <param name="path">The path.</param>
        bool IsUncPath(string path);

        /// <summary>
        /// Returns true for Unix paths
        /// </summary>
        /// <param name="path">The file path.</param>
        bool IsUnixPath(string path);

        /// <summary>
        /// Wrapper for File.Move
        /// </summary>
        /// <param name="sourceFile">The file to move source.</param>
        /// <param name="destinationFile">The file to move destination.</param>
        void MoveFile(string sourceFile, string destinationFile);

        /// <summary>
        /// Wrapper for Directory.PathEndsWithTrailingBackSlash
        /// </summary>
        /// <param name="path">The path to check for trailing back slash.</param>
        /// <returns>True if the path ends with a trailing backslash.</returns>
        bool PathEndsWithTrailingBackSlash(string path);

        /// <summary>
        /// Wrapper for File.ReadAllText
        /// </summary>
        /// <param name="path">the path</param>
        string ReadAllText(string path);

        /// <summary>
        /// Set the creation time for a directory
        /// </summary>
        /// <param name="path">the directory path</param>
        /// <param name="value">the date value</param>
        void SetDirectoryCreationTime(string path, DateTime value);

        /// <summary>
        /// Set the access time for a directory
        /// </summary>
        /// <param name="path">the directory path</param>
        /// <param name="value">the date value</param>
        void SetDirectoryLastAccessTime(string path, DateTime value);

        /// <summary>
        /// Set the write time of a directory
        /// </summary>
        /// <param name="path">the directory path</param>
        /// <param name="value">the date value</param>
        void SetDirectoryLastWriteTime(string path, DateTime value);

        /// <summary>
        /// Set the creation time for a file
        /// </summary>
        /// <param name="path">the file path</param>
        /// <param name="value">the date value</param>
        void SetFileCreationTime(string path, DateTime value);

        /// <summary>
        /// Set the access time for a file
        /// </summary>
        /// <param name="path">the file path</param>
        /// <param name="value">the date value</param>
        void SetFileLastAccessTime(string path, DateTime value);

        /// <summary>
        /// Set the write time of a file
        /// </summary>
        /// <param name="path">the file path</param>
        /// <param name="value">the date value</param>
        void SetFileLastWriteTime(string path, DateTime value);

        /// <summary>
        /// Trims a leading forward or back slash from a file path
        /// </summary>
        /// <param name="path">The file path.</param>
        string TrimLeadingSlash(string path);

        /// <summary>
        /// Trims a trailing slash from a file path
        /// </summary>
        /// <param name="path">The file path.</param>
        string TrimTrailingSlash(string path);

        /// <summary>
        /// Wraps File.WriteAllText
        /// </summary>
        /// <param name="path">the path</param>
        /// <param name="contents">text to write to the file</param>
        void WriteAllText(string path, string contents);

        #endregion Methods
    }
}
