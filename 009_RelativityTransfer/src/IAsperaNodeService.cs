/*
 * Declares asynchronous operations on a remote node: deleting paths, checking whether files or
 * directories exist, reading file, directory and browse details, querying free space and system
 * information, and testing whether a directory is empty. Every operation takes a CancellationToken
 * and returns a response DTO or a bool. MaxRetryAttempts and TimeoutSeconds are the only writable
 * members.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Dto;

namespace Relativity.Transfer
{
	internal interface IAsperaNodeService
	{
		HttpConnectionInfo ConnectionInfo { get; }

		int MaxRetryAttempts { get; set; }

		double TimeoutSeconds { get; set; }

		Task<DeletePathResponseDto> DeleteFileAsync(string path, CancellationToken token);

		/// <summary>
		/// The three DeleteFileAsync overloads take one path, many paths, or a ready-built request,
		/// and all return the same response type.
		/// </summary>
		Task<DeletePathResponseDto> DeleteFileAsync(IEnumerable<string> paths, CancellationToken token);

		Task<DeletePathResponseDto> DeleteFileAsync(DeletePathRequestDto request, CancellationToken token);

		Task<bool> DirectoryExistsAsync(string path, CancellationToken token);

		Task<bool> FileExistsAsync(string path, CancellationToken token);

		Task<FileInfoDto> GetDirectoryInfoAsync(string path, CancellationToken token);

		Task<FileInfoDto> GetFileInfoAsync(string path, CancellationToken token);

		Task<BrowseDirectoryResponseDto> GetFileExistsAsync(string path, string fileName, CancellationToken token);

		Task<BrowseDirectoryResponseDto> GetBrowseDirectoryInfoAsync(BrowseDirectoryRequestDto request, CancellationToken token);

		Task<BrowseDirectoryResponseDto> GetBrowseDirectoryInfoAsync(BrowseDirectoryRequestDto request, CancellationToken token, bool checkError);

		Task<FilesInfoResponseDto> GetFilesInfoAsync(FilesInfoRequestDto request, CancellationToken token);

		Task<BrowseDirectoryResponseDto> GetDirectoryExistsAsync(string path, CancellationToken token);

		Task<AvailableSpaceResponseDto> GetAvailableSpaceAsync(IEnumerable<string> paths, CancellationToken token);

		Task<SystemInfoResponseDto> GetSystemInfoAsync(CancellationToken token);

		Task<bool> IsEmpty(string path, CancellationToken token);
	}
}
