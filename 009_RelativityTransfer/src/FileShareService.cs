namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;

	using Dto;

	/// <summary>
	/// Provides operations for getting details of items within file share.
	/// </summary>
	/// <remarks>
	/// This class is thread safe but method calls may return invalid results if content of file share is changed (for example
	/// if stream transfer controller is uploading to file share and this type is used to check item existence.
	/// </remarks>
	internal partial class FileShareService : IFileShareService
	{
		/// <summary>
		/// Every command name is appended to this base path to form the endpoint, so the constants
		/// must match the service method names exactly.
		/// </summary>
		private const string _END_POINT = "/Relativity.Rest/api/Relativity.StagingExplorer.Services.StagingManager.IStagingManagerModule/FileManagementService/";
		private const string _COMMAND_QUERY = "QueryAsync";
		private const string _COMMAND_QUERY_PROPERTIES = "QueryPropertiesAsync";
		private const string _COMMAND_GET_ITEM = "GetItemAsync";
		private const string _COMMAND_GET_ITEMS = "GetItemsAsync";
		private const string _COMMAND_DELETE = "DeleteAsync";
		private const string _COMMAND_ITEM_EXIST = "ItemExistsAsync";
		private const string _COMMAND_ITEMS_EXIST = "ItemsExistAsync";

		private readonly IFileShareRestClient _fileShareRestClient;
		private readonly int _fileShareId;
		private readonly bool _throwExceptions;

		/// <summary>
		/// Initializes a new instance of the <see cref="FileShareService"/> class.
		/// </summary>
		/// <param name="connectionInfo">Connection information</param>
		/// <param name="configuration">Client configuration</param>
		/// <param name="fileShareId">File share id</param>
		/// <param name="throwExceptions">True if exception should be thrown when response message contains an error code
		/// different from <see cref="FileShareOperationErrorCode.Unknown"/></param>
		/// <param name="log">Transfer logger</param>
		internal FileShareService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, int fileShareId, ITransferLog log, bool throwExceptions = true)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			// The share id is sent in every request, so it is checked up front rather than failing
			// on the first call.
			if (fileShareId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(fileShareId), fileShareId, "FileShare id should be greater than zero");
			}

			// This constructor always builds its own REST client; the other overload accepts one
			// from the caller.
			_fileShareRestClient = new FileShareRestClient(connectionInfo, configuration, log);
			_fileShareId = fileShareId;
			_throwExceptions = throwExceptions;
		}

		/// <summary>
		/// Accepts an existing REST client; unlike the other constructor it does not check a
		/// logger.
		/// </summary>
		internal FileShareService(IFileShareRestClient restClient, int fileShareId, bool throwExceptions)
		{
			if (restClient == null)
			{
				throw new ArgumentNullException(nameof(restClient));
			}

			if (fileShareId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(fileShareId), fileShareId, "FileShare id should be greater than zero");
			}

			_fileShareRestClient = restClient;
			_fileShareId = fileShareId;
			_throwExceptions = throwExceptions;
		}

		/// <summary>
		/// Determines whether a specified file exist on share.
		/// </summary>
		/// <param name="path">path to specified item.</param>
		/// <param name="token">Cancellation token</param>
		/// <returns>True if a specified file exist on share.</returns>
		public async Task<bool> ItemExistsAsync(string path, CancellationToken token)
		{
			var message = new ItemExistsRequestDto
			{
				FileshareId = _fileShareId,
				Path = path,
			};

			ItemExistsResponseDto response = await SendFileShareMessage<ItemExistsResponseDto, ItemExistsRequestDto>(message, _COMMAND_ITEM_EXIST, token);
			// When exceptions are turned off, an error response still reaches here and its Exist
			// value is returned as is.
			return response.Exist;
		}

		/// <summary>
		/// Determines whether a list of specified files exist on share.
		/// </summary>
		/// <param name="paths">path to specified item.</param>
		/// <param name="token">Cancellation token</param>
		/// <returns>True if a list of files exist on share.</returns>
		public async Task<bool> ItemsExistAsync(IEnumerable<string> paths, CancellationToken token)
		{
			var message = new ItemsExistRequestDto()
			{
				FileshareId = _fileShareId,
				Paths = paths.ToArray(),
			};

			ItemsExistResponseDto response = await SendFileShareMessage<ItemsExistResponseDto, ItemsExistRequestDto>(message, _COMMAND_ITEMS_EXIST, token);
			return response.Exist;
		}

		/// <summary>
		/// Check is specified diretory exist and do not contains any subitems.
		/// </summary>
		/// <param name="path">Path to directory.</param>
		/// <param name="token">Cancellation token</param>
		/// <returns>True if a directory is empty or do not exist.</returns>
		public async Task<bool> DirectoryEmptyAsync(string path, CancellationToken token)
		{
			// Requests the first page with one item at most, which is enough to learn the total
			// count.
			BrowseDirectoryResponseDto response = await BrowseDirectoryAsync(path, 0, 1, 1, token).ConfigureAwait(false);
			// An error response yields false, so a missing directory counts as empty only when the
			// service reports it without an error code.
			return IsValidResponse(response.ErrorCode) && response.TotalCount <= 0;
		}

		/// <summary>
		/// Provides information about the item on file share.
		/// </summary>
		/// <param name="path">Path to item</param>
		/// <param name="token">Cancellation token</param>
		/// <returns>Item details.</returns>
		public async Task<FileShareItem> GetFileShareItemAsync(string path, CancellationToken token)
		{
			var message = new GetItemRequestDto
			{
				FileshareId = _fileShareId,
				Path = path,
			};

			GetItemResponseDto response = await SendFileShareMessage<GetItemResponseDto, GetItemRequestDto>(message, _COMMAND_GET_ITEM, token);
			return response.Item;
		}

		public async Task<IEnumerable<FileShareItem>> GetFileShareItemsAsync(IEnumerable<string> directories, IEnumerable<string> files, CancellationToken token)
		{
			var message = new GetItemsRequestDto()
			{
				FileshareId = _fileShareId,
				DirectoriesPaths = directories.ToArray(),
				FilesPaths = files.ToArray(),
			};

			GetItemsResponseDto response = await SendFileShareMessage<GetItemsResponseDto, GetItemsRequestDto>(message, _COMMAND_GET_ITEMS, token);
			return response.Items;
		}

		/// <summary>
		/// Provides details about the contents of a directory on the file share.
		/// </summary>
		/// <param name="path">File share path to directory</param>
		/// <param name="page">Indexed of the page where browse should start, zero based.</param>
		/// <param name="pageSize">Page size</param>
		/// <param name="enumerateMax">Specifies how many group of files and directories at most will be returned in response to single query method call.</param>
		/// <param name="token">Cancellation token</param>
		/// <returns>Total count of directories and files contained in the directory and a list of files and directories references within the directory on the file share.</returns>
		public async Task<BrowseDirectoryResponseDto> BrowseDirectoryAsync(string path, int page, int pageSize,
			int enumerateMax, CancellationToken token)
		{
			// Unlike the other queries, browsing sends a cancellable message with two fresh
			// identifiers per call.
			var message = new FileShareMessageWithCancel<BrowseDirectoryRequestDto>(new BrowseDirectoryRequestDto()
			{
				FileshareId = _fileShareId,
				Path = path,
				MaxItems = enumerateMax,
				Page = page,
				PageSize = pageSize,
			}, Guid.NewGuid(), Guid.NewGuid());

			BrowseDirectoryResponseDto response = await _fileShareRestClient.RequestPostAsync<BrowseDirectoryResponseDto, BrowseDirectoryRequestDto>(message, _END_POINT + _COMMAND_QUERY, token)
				.ConfigureAwait(false);

			// A result over the item limit is returned as usable rather than treated as a failure.
			if (IsValidResponse(response.ErrorCode) || response.ErrorCode == FileShareOperationErrorCode.QueryItemsLimitExceeded)
			{
				return response;
			}

			if (_throwExceptions)
			{
				throw new FileShareException(response.ErrorCode, response.Error);
			}

			// With exceptions turned off the caller must inspect ErrorCode itself.
			return response;
		}

		/// <summary>
		/// Provides details about item on file share.
		/// </summary>
		/// <param name="path">Relative path to file share path</param>
		/// <param name="token">Cancellation token</param>
		/// <returns>Information about the item</returns>
		public async Task<QueryPropertiesResponseDto> GetItemAttributesAsync(string path, CancellationToken token)
		{
			var message = new QueryPropertiesRequestDto
			{
				FileshareId = _fileShareId,
				Path = path,
			};

			return await SendFileShareMessage<QueryPropertiesResponseDto, QueryPropertiesRequestDto>(message, _COMMAND_QUERY_PROPERTIES, token);
		}

		/// <summary>
		/// Deletes empty directories from file share.
		/// </summary>
		/// <param name="paths">Directories paths.</param>
		/// <param name="token">Cancellation token</param>
		public async Task DeleteDirectoriesAsync(IEnumerable<string> paths, CancellationToken token)
		{
			// Paths are sent as directories, so the service is asked to delete them as
			// directories, not files.
			await DeleteAsync(paths, false, token).ConfigureAwait(false);
		}

		/// <summary>
		/// Deletes files from file share.
		/// </summary>
		/// <param name="paths">Files paths.</param>
		/// <param name="token">Cancellation token</param>
		public async Task DeleteFilesAsync(IEnumerable<string> paths, CancellationToken token)
		{
			await DeleteAsync(paths, true, token).ConfigureAwait(false);
		}

		private async Task DeleteAsync(IEnumerable<string> paths, bool isFile, CancellationToken token)
		{
			var request = new DeleteFileRequestDto
			{
				SourceFileshareId = _fileShareId,
				CorrelationId = Guid.NewGuid(),
				SourcePaths = paths.Select(path => new FileOperationSourcePath { Path = path, IsFile = isFile }),
			};
			var message = new FileShareMessage<DeleteFileRequestDto>(request);
			// Delete failures reported in the body are raised only when exceptions are turned on.
			FileShareResponseBaseDto response = await _fileShareRestClient.RequestPostAsync<FileShareResponseBaseDto, DeleteFileRequestDto>(message, _END_POINT + _COMMAND_DELETE, token).ConfigureAwait(false);
			if (!IsValidResponse(response.ErrorCode) && _throwExceptions)
			{
				throw new FileShareException(response.ErrorCode, response.Error);
			}
		}
	}
}
