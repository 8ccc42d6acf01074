/*
 * Carries out the path, file and directory operations over System.IO, mostly as one-line
 * pass-throughs. It adds string helpers that treat both '\\' and '/' as separators. Directory and
 * file listings are turned into FolderItem and FileItem values through two private factories.
 * Apart from those helpers, failures come straight from System.IO.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// The default <see cref="IFileSystemService"/>, over System.IO.
	/// </summary>
	internal class FileSystemService : IFileSystemService
	{
		/// <summary>
		/// The separator follows the path's form. "/data" becomes "/data/", and "C:\\x" becomes
		/// "C:\\x\\". Null or empty input, and a path already ending in either slash, are returned
		/// unchanged.
		/// </summary>
		public string AddTrailingBackSlash(string path)
		{
			if (string.IsNullOrEmpty(path) || this.PathEndsWithTrailingBackSlash(path))
			{
				return path;
			}

			return path + (this.IsUnixPath(path) ? "/" : "\\");
		}

		public string ChangeExtension(string path, string extension) => Path.ChangeExtension(path, extension);

		public string Combine(string path1, string path2) => Path.Combine(path1, path2);

		/// <summary>
		/// When one part is null or empty, the other is returned as is. Otherwise every trailing
		/// slash of path1 and every leading slash of path2 is dropped and a single backslash joins
		/// them. For example, "\\\\srv\\share\\" and "/a/b" give "\\\\srv\\share\\a/b": slashes
		/// inside path2 are not changed.
		/// </summary>
		public string CombineUnc(string path1, string path2)
		{
			if (string.IsNullOrEmpty(path1))
			{
				return path2;
			}

			if (string.IsNullOrEmpty(path2))
			{
				return path1;
			}

			return this.TrimTrailingSlash(path1) + "\\" + path2.TrimStart('\\', '/');
		}

		public void CopyFile(string sourceFile, string destinationFile, bool overwrite) => File.Copy(sourceFile, destinationFile, overwrite);

		public void CreateDirectory(string directory) => Directory.CreateDirectory(directory);

		/// <summary>
		/// FileMode.Create truncates an existing file. FileShare.None keeps other opens out until
		/// the stream is disposed.
		/// </summary>
		public FileStream CreateNewFileStreamWithReadWriteAccess(string file) => new FileStream(file, FileMode.Create, FileAccess.ReadWrite, FileShare.None);

		/// <summary>
		/// The file must exist. Other handles may still read and write it while this stream is
		/// open.
		/// </summary>
		public FileStream CreateOpenFileStreamWithReadOnlyAccess(string file) => new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

		public void DeleteDirectory(string path, bool recursive) => Directory.Delete(path, recursive);

		public void DeleteFile(string file) => File.Delete(file);

		public bool DirectoryExists(string directory) => Directory.Exists(directory);

		/// <summary>
		/// "*" with top-directory-only searching lists the direct subdirectories.
		/// </summary>
		public IEnumerable<FolderItem> EnumerateDirectories(string path) => this.EnumerateDirectories(path, "*");

		public IEnumerable<FolderItem> EnumerateDirectories(string path, string searchPattern) => this.EnumerateDirectories(path, searchPattern, SearchOption.TopDirectoryOnly);

		public IEnumerable<FolderItem> EnumerateDirectories(string path, string searchPattern, SearchOption searchOption)
		{
			// DirectoryInfo.EnumerateDirectories is deferred, so errors from the listing can come
			// up while the caller iterates, not at this call.
			return new DirectoryInfo(path).EnumerateDirectories(searchPattern, searchOption).Select(CreateFolderItem);
		}

		public IEnumerable<FileItem> EnumerateFiles(string path) => this.EnumerateFiles(path, "*");

		public IEnumerable<FileItem> EnumerateFiles(string path, string searchPattern) => this.EnumerateFiles(path, searchPattern, SearchOption.TopDirectoryOnly);

		public IEnumerable<FileItem> EnumerateFiles(string path, string searchPattern, SearchOption searchOption)
		{
			return new DirectoryInfo(path).EnumerateFiles(searchPattern, searchOption).Select(CreateFileItem);
		}

		public bool FileExists(string file) => File.Exists(file);

		public FolderItem GetFolderItem(string path) => CreateFolderItem(new DirectoryInfo(path));

		public string GetDirectoryName(string path) => Path.GetDirectoryName(path);

		public FileItem GetFileItem(string path) => CreateFileItem(new FileInfo(path));

		public string[] GetFiles(string path) => Directory.GetFiles(path);

		public string[] GetFiles(string path, string searchPattern) => Directory.GetFiles(path, searchPattern);

		public string[] GetFiles(string path, string searchPattern, SearchOption searchOption) => Directory.GetFiles(path, searchPattern, searchOption);

		public DateTime GetFileCreationTime(string path) => File.GetCreationTime(path);

		public DateTime GetFileLastAccessTime(string path) => File.GetLastAccessTime(path);

		public DateTime GetFileLastWriteTime(string path) => File.GetLastWriteTime(path);

		public long GetFileLength(string path) => new FileInfo(path).Length;

		public string GetFileName(string file) => Path.GetFileName(file);

		public string GetFileNameWithoutExtension(string path) => Path.GetFileNameWithoutExtension(path);

		public string GetFullPath(string path) => Path.GetFullPath(path);

		public string GetPathRoot(string path) => Path.GetPathRoot(path);

		public string GetTempFileName() => Path.GetTempFileName();

		/// <summary>
		/// Any() stops at the first entry, so a large directory is not listed in full.
		/// </summary>
		public bool IsDirectoryEmpty(string directory) => !Directory.EnumerateFileSystemEntries(directory).Any();

		public bool IsPathRooted(string path) => Path.IsPathRooted(path);

		/// <summary>
		/// Only a leading pair of backslashes counts. A path starting with "//" is not treated as
		/// UNC.
		/// </summary>
		public bool IsUncPath(string path) => !string.IsNullOrEmpty(path) && path.StartsWith("\\\\", StringComparison.Ordinal);

		public bool IsUnixPath(string path) => !string.IsNullOrEmpty(path) && path.StartsWith("/", StringComparison.Ordinal);

		public void MoveFile(string sourceFile, string destinationFile) => File.Move(sourceFile, destinationFile);

		/// <summary>
		/// Either separator counts, which matches the check AddTrailingBackSlash relies on.
		/// </summary>
		public bool PathEndsWithTrailingBackSlash(string path) => !string.IsNullOrEmpty(path) && (path.EndsWith("\\", StringComparison.Ordinal) || path.EndsWith("/", StringComparison.Ordinal));

		public string ReadAllText(string path) => File.ReadAllText(path);

		public void SetDirectoryCreationTime(string path, DateTime value) => Directory.SetCreationTime(path, value);

		public void SetDirectoryLastAccessTime(string path, DateTime value) => Directory.SetLastAccessTime(path, value);

		public void SetDirectoryLastWriteTime(string path, DateTime value) => Directory.SetLastWriteTime(path, value);

		public void SetFileCreationTime(string path, DateTime value) => File.SetCreationTime(path, value);

		public void SetFileLastAccessTime(string path, DateTime value) => File.SetLastAccessTime(path, value);

		public void SetFileLastWriteTime(string path, DateTime value) => File.SetLastWriteTime(path, value);

		/// <summary>
		/// Every leading separator is removed, not just one: "\\/a" becomes "a".
		/// </summary>
		public string TrimLeadingSlash(string path) => string.IsNullOrEmpty(path) ? path : path.TrimStart('\\', '/');

		/// <summary>
		/// Every trailing separator is removed: "a\\//" becomes "a".
		/// </summary>
		public string TrimTrailingSlash(string path) => string.IsNullOrEmpty(path) ? path : path.TrimEnd('\\', '/');

		public void WriteAllText(string path, string contents) => File.WriteAllText(path, contents);

		private static FileItem CreateFileItem(FileInfo info) => new FileItem(info.FullName, info.Name, info.DirectoryName, info.Length);

		/// <summary>
		/// A root directory has no parent, so the folder item's parent stays null.
		/// </summary>
		private static FolderItem CreateFolderItem(DirectoryInfo info) => new FolderItem(info.FullName, info.Name, info.Parent?.FullName);
	}
}
