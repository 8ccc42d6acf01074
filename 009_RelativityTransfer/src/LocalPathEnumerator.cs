namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Represents the legacy path enumerator for local paths: searches the local file system through the file system service.
	/// </summary>
	[Obsolete("This enumeration support will be removed in next release. In order to perform file enumeration use EnumerationBuilder and IEnumerationOrchestrator")]
	internal class LocalPathEnumerator : PathEnumeratorBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="LocalPathEnumerator"/> class.
		/// </summary>
		/// <param name="fileSystemService">The file system service.</param>
		/// <param name="pathValidationProvider">The path validation provider.</param>
		/// <param name="log">The transfer log.</param>
		public LocalPathEnumerator(IFileSystemService fileSystemService, IPathValidationProvider pathValidationProvider, ITransferLog log)
			: base(log, pathValidationProvider, fileSystemService)
		{
		}

		/// <inheritdoc />
		protected override Task<bool> OnCheckFileExistsAsync(string path, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.FileExists(path));
		}

		/// <inheritdoc />
		protected override Task<bool> OnCheckFolderExistsAsync(string path, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.DirectoryExists(path));
		}

		/// <inheritdoc />
		protected override Task<bool> OnCheckIsEmptyAsync(string path, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.IsDirectoryEmpty(path));
		}

		/// <inheritdoc />
		protected override Task<IEnumerable<FileItem>> OnEnumerateFilesAsync(string path, PathEnumeratorContext context, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.EnumerateFiles(path));
		}

		/// <inheritdoc />
		protected override Task<IEnumerable<FolderItem>> OnEnumerateFoldersAsync(string path, PathEnumeratorContext context, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.EnumerateDirectories(path));
		}

		/// <inheritdoc />
		protected override Task<FileItem> OnGetFileItemAsync(string path, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.GetFileItem(path));
		}

		/// <inheritdoc />
		protected override Task<FolderItem> OnGetFolderItemAsync(string path, CancellationToken token)
		{
			return Task.FromResult(this.FileSystemService.GetFolderItem(path));
		}
	}
}
