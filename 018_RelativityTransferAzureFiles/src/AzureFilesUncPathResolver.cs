namespace Relativity.Transfer.AzureFiles
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using Resources;

	/// <summary>
	/// Defines how UNC paths are resolved against an Azure File Share and its configured back end storage.
	/// </summary>
	public class AzureFilesUncPathResolver : RemotePathResolverBase
	{
		/// <summary>
		/// Split segments of the share path, filled on first resolve and emptied whenever
		/// FileShareUncPath is set.
		/// </summary>
		private string fileShareUncPath;
		private readonly List<string> fileShareUncPathSplit = new List<string>();
		private int pathComponentsToRemove;

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesUncPathResolver"/> class. 
		/// </summary>
		/// <param name="fileShareUncPath"> The file share UNC path. </param>
		public AzureFilesUncPathResolver(string fileShareUncPath)
		{
			// Keeps the last DocRootLevels segments of the share path in resolved paths. With 1
			// and a share path of \\server\share\root, the result starts at "root".
			DocRootLevels = 1;
			FileShareUncPath = fileShareUncPath;
			ValidateFolderNames = false;
		}

		/// <summary>
		/// Gets or sets the level of named folders (paths) to exclude. Default value is 1 which ignores the UNC server and share name.
		/// </summary>
		/// <value>
		/// The document root levels.
		/// </value>
		public int DocRootLevels
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the file share UNC path.
		/// </summary>
		/// <value>
		/// The file share UNC path.
		/// </value>
		public string FileShareUncPath
		{
			get
			{
				return this.fileShareUncPath;
			}

			set
			{
				// Services that support remote file systems are implemented differently on each OS.
				// Having a slash at the end of the UNC path is one of them. In UNIX, a backslash is converted
				// to a forward slash unless escaped.
				// When using normalize functions on windows (since this is windows only), it may be necessary to 
				// temporarily add a single slash to get these functions to work and then remove it later.
				if (!string.IsNullOrEmpty(value))
				{
					value = RemotePathResolverBase.FileSystemService.TrimTrailingSlash(value);
				}

				this.fileShareUncPath = value;
				// Resetting the cache here makes the next resolve split the new share path.
				this.fileShareUncPathSplit.Clear();
				this.pathComponentsToRemove = 0;
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to validate the file share UNC path folder names match.
		/// </summary>
		/// <value>
		///   <c>true</c> to validate the file share UNC path folder names match; otherwise <c>false</c>.
		/// </value>
		public bool ValidateFolderNames
		{
			get; set;
		}

		/// <inheritdoc cref="RemotePathResolver"/>
		protected override string OnResolvePath(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException("path");
			}

			// Paths that are not UNC are already share-relative and pass through unchanged.
			if (!RemotePathResolverBase.FileSystemService.IsUncPath(path))
			{
				return path;
			}

			if (string.IsNullOrEmpty(this.FileShareUncPath))
			{
				throw new TransferException(string.Format(CultureInfo.CurrentCulture, AzureFilesStrings.AzureFilesUncPathResolverFileShareNullExceptionMessage, path), true);	
			}
			
			// Since Transfer.Path uses System.Uri and this collapses the server path '\\\\' to a single backslash */
			path = Normalize(path); 
			
			if (this.fileShareUncPathSplit.Count == 0)
			{
				// Cached once per share path value; changing DocRootLevels after the first resolve
				// has no effect until FileShareUncPath is set again.
				this.fileShareUncPathSplit.AddRange(FileShareUncPath.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.TrimEnd()));
				// Example: \\server\share\root splits to 3 segments, so with DocRootLevels 1 the
				// first 2 are dropped.
				this.pathComponentsToRemove = this.fileShareUncPathSplit.Count - this.DocRootLevels;
			}

			// Each segment is trimmed of trailing whitespace on both sides, so "root " and "root"
			// compare equal.
			List<string> declaredPathSplit = path.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.TrimEnd()).ToList();
			// A path with fewer segments than the share path cannot lie under it. The message
			// counts folders without the server segment.
			if (declaredPathSplit.Count < this.fileShareUncPathSplit.Count)
			{
				throw new TransferException(string.Format(CultureInfo.CurrentCulture, AzureFilesStrings.AzureFilesUncPathResolverFolderCountExceptionMessage, FileShareUncPath, fileShareUncPathSplit.Count - 1, path, declaredPathSplit.Count - 1), true);
			}

			if (this.ValidateFolderNames)
			{
				// Starts at 1, so the server segment is never compared. Folder names match
				// ordinally, ignoring case.
				for (var i = 1; i < this.fileShareUncPathSplit.Count; i++)
				{
					if (string.Compare(declaredPathSplit[i], this.fileShareUncPathSplit[i], StringComparison.OrdinalIgnoreCase) != 0)
					{
						throw new TransferException(string.Format(CultureInfo.CurrentCulture, AzureFilesStrings.AzureFilesUncPathResolverFolderNameMatchExceptionMessage, this.FileShareUncPath, path), true);
					}
				}
			} 			

			// Example: \\server\share\root\a\b.txt skips 2 segments, giving root\a\b.txt, which is
			// then converted to Unix form.
			return PathHelper.NormalizeUnixPath(string.Join("\\", declaredPathSplit.Skip(this.pathComponentsToRemove)));
		}

		private static string Normalize(string path)
		{
			// Assumes the path starts with two server slashes. Doubled backslashes after them
			// collapse to one.
			return @"\\" + path.Substring(2).Replace(@"\\", @"\"); // re-add server slashes
		}
	}
}
