/*
 * Turns UNC file-share paths into container-relative paths by dropping the leading components of
 * the configured share path while keeping DocRootLevels of them. The split share path and the
 * count to remove are worked out on the first UNC resolve and cached until FileShareUncPath is set
 * again. Non-UNC paths are returned unchanged.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Relativity.Transfer.AzureBlob
{
	public class AzureBlobUncPathResolver : RemotePathResolverBase
	{
		private string fileShareUncPath;
		private readonly List<string> fileShareUncPathSplit = new List<string>();
		private int pathComponentsToRemove;

		public AzureBlobUncPathResolver(string fileShareUncPath)
		{
			this.DocRootLevels = 1;
			this.FileShareUncPath = fileShareUncPath;
			this.ValidateFolderNames = false;
		}

		public int DocRootLevels { get; set; }

		public string FileShareUncPath
		{
			get => this.fileShareUncPath;
			set
			{
				if (!string.IsNullOrEmpty(value))
				{
					value = FileSystemService.TrimTrailingSlash(value);
				}

				this.fileShareUncPath = value;
				// Resetting the cache makes the next resolve re-split the new share path with the
				// current DocRootLevels.
				this.fileShareUncPathSplit.Clear();
				this.pathComponentsToRemove = 0;
			}
		}

		public bool ValidateFolderNames { get; set; }

		protected override string OnResolvePath(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path));
			}

			if (!FileSystemService.IsUncPath(path))
			{
				// For cases where we are uploading or downloading without any exported files.
				return path;
			}

			if (string.IsNullOrEmpty(this.FileShareUncPath))
			{
				throw new TransferException(
					string.Format(
						CultureInfo.CurrentCulture,
						Resources.AzureBlobStrings.AzureBlobUncPathResolverFileShareNullExceptionMessage,
						path),
					true);
			}

			path = Normalize(path);

			if (this.fileShareUncPathSplit.Count == 0)
			{
				this.fileShareUncPathSplit.AddRange(
					this.FileShareUncPath.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.TrimEnd()));
				// With share \\server\share\files (3 components) and DocRootLevels 1, this is 2.
				// \\server\share\files\a\b.txt then keeps files\a\b.txt before Unix normalization.
				this.pathComponentsToRemove = this.fileShareUncPathSplit.Count - this.DocRootLevels;
			}

			var pathSplit = path.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries)
				.Select(x => x.TrimEnd())
				.ToList();
			// A path shorter than the share path cannot lie under it, so the resolve fails
			// fatally.
			if (pathSplit.Count < this.fileShareUncPathSplit.Count)
			{
				throw new TransferException(
					string.Format(
						CultureInfo.CurrentCulture,
						Resources.AzureBlobStrings.AzureBlobUncPathResolverFolderCountExceptionMessage,
						this.FileShareUncPath,
						this.fileShareUncPathSplit.Count - 1,
						path,
						pathSplit.Count - 1),
					true);
			}

			if (this.ValidateFolderNames)
			{
				// Index 0, the server component, is never compared.
				for (int i = 1; i < this.fileShareUncPathSplit.Count; i++)
				{
					if (string.Compare(pathSplit[i], this.fileShareUncPathSplit[i], StringComparison.OrdinalIgnoreCase) != 0)
					{
						throw new TransferException(
							string.Format(
								CultureInfo.CurrentCulture,
								Resources.AzureBlobStrings.AzureBlobUncPathResolverFolderNameMatchExceptionMessage,
								this.FileShareUncPath,
								path),
							true);
					}
				}
			}

			return PathHelper.NormalizeUnixPath(string.Join("\\", pathSplit.Skip(this.pathComponentsToRemove)));
		}

		private static string Normalize(string path)
		{
			// Keeps the leading double backslash and replaces each doubled backslash after it with
			// one.
			return @"\\" + path.Substring(2).Replace(@"\\", @"\");
		}
	}
}
