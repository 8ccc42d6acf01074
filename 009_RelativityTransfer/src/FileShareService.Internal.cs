/*
 * Helpers shared by the file share operations: sending a request and checking its error code, and
 * normalising path separators.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	using Dto;

	internal partial class FileShareService
	{
		/// <summary>
		/// An error code of Unknown means success. Any other code throws a FileShareException when
		/// _throwExceptions is set. Otherwise the response is returned so the caller can inspect
		/// the error.
		/// </summary>
		internal async Task<TResponse> SendFileShareMessage<TResponse, TRequest>(TRequest request, string command, CancellationToken token)
			where TResponse : FileShareResponseBaseDto, new()
		{
			var message = new FileShareMessage<TRequest>(request);
			var response = await _fileShareRestClient.RequestPostAsync<TResponse, TRequest>(message, _END_POINT + command, token).ConfigureAwait(false);
			if (response == null)
			{
				throw new ArgumentNullException("HTTP response is null for command \"" + command + "\" (response: " + nameof(TResponse) + ")");
			}

			if (IsValidResponse(response.ErrorCode))
			{
				return response;
			}

			if (_throwExceptions)
			{
				throw new FileShareException(response.ErrorCode, response.Error);
			}

			return response;
		}

		internal bool IsValidResponse(FileShareOperationErrorCode responseError)
		{
			return responseError == FileShareOperationErrorCode.Unknown;
		}

		internal static string StandardizePathSeparator(string path)
		{
			// For example, "a/b/c" becomes "a\b\c".
			return path.Replace('/', '\\');
		}

		internal string RemoveLastSeparator(string path)
		{
			// Removes at most one trailing backslash, so "dir\" becomes "dir" and "dir\\" becomes
			// "dir\". A single "\" is left unchanged.
			if (path.Length <= 1 || !path.EndsWith(@"\"))
			{
				return path;
			}

			return path.Remove(path.Length - 1);
		}
	}
}
