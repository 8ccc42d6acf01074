namespace Relativity.Transfer.Aspera.Paths
{
	using System;
	using System.Linq;

	/// <summary>
	/// Maps a UNC path under the workspace's file share to its path on the Aspera server, whose doc root is
	/// <see cref="AsperaClientConfiguration.DocRootLevels"/> levels above the share's folder: with 1 and the share
	/// \\server\share\files, \\server\share\files\a\b.txt becomes /files/a/b.txt. Other paths pass through unchanged.
	/// </summary>
	internal class AsperaUncPathResolver : RemotePathResolverBase
	{
		private readonly string fileShareUncPath;
		private readonly int docRootLevels;

		public AsperaUncPathResolver(string fileShareUncPath, int docRootLevels)
		{
			this.fileShareUncPath = fileShareUncPath;
			this.docRootLevels = docRootLevels;
		}

		/// <inheritdoc />
		protected override string OnResolvePath(string path)
		{
			if (!FileSystemService.IsUncPath(path))
			{
				return path;
			}

			string[] share = Split(this.fileShareUncPath);
			string[] folders = Split(path);
			if (share.Length == 0 || folders.Length < share.Length)
			{
				throw new TransferException($"The '{path}' path is not under the workspace's file share '{this.fileShareUncPath}'.", true);
			}

			return PathHelper.NormalizeUnixPath(string.Join("/", folders.Skip(share.Length - this.docRootLevels)));
		}

		private static string[] Split(string path)
		{
			return (path ?? string.Empty).Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries);
		}
	}
}
