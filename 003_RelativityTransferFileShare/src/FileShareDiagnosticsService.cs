/*
 * Tests whether file share paths can be used for transfers by creating and then deleting a test
 * file in each one, with Polly retrying after I/O errors. The parameterless overload tests the
 * configured UNC path first. Only if that passes and SupportCheckPath is set does it test that
 * path too, and the first failing result is returned. Each single-path check runs on the thread
 * pool and turns the usual access errors into an unsupported result with a message instead of an
 * exception.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.Transfer.FileShare.Resources;

namespace Relativity.Transfer.FileShare
{
	public class FileShareDiagnosticsService
	{
		private const string TestFileNamePrefix = "REL_FSClient_DiagTest_";
		private readonly string testFileName;
		private readonly FileShareClientConfiguration configuration;
		private readonly IFileSystemService fileSystemService;
		private readonly ITransferLog transferLog;

		public FileShareDiagnosticsService([NotNull] FileShareClientConfiguration configuration, [NotNull] IFileSystemService fileSystemService, ITransferLog log)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}
			if (fileSystemService == null)
			{
				throw new ArgumentNullException("fileSystemService");
			}
			if (log == null)
			{
				throw new ArgumentNullException("log");
			}

			this.configuration = configuration;
			this.transferLog = log;
			this.fileSystemService = fileSystemService;
			// The name is fixed for this instance, so every check writes and later deletes the
			// same file name in the folder it tests.
			this.testFileName = $"{FileShareDiagnosticsService.TestFileNamePrefix}{Guid.NewGuid()}";
		}

		public async Task<ISupportCheckResult> TestConnectivityAsync(CancellationToken token)
		{
			//Test connectivity using UNC path returned from workspace if necessary
			var checkResult = await this.TestConnectivityAsync(this.configuration.FileShareUncPath, token).ConfigureAwait(false);

			// A failure on the workspace path ends the check before SupportCheckPath is tried.
			if (!checkResult.IsSupported)
			{
				return checkResult;
			}

			//Test connectivity using SupportCheckPath override if configured
			if (string.IsNullOrEmpty(this.configuration.SupportCheckPath))
			{
				return checkResult;
			}
			else
			{
				var supportCheck = await this.TestConnectivityAsync(this.configuration.SupportCheckPath, token).ConfigureAwait(false);
				if (!supportCheck.IsSupported)
				{
					return supportCheck;
				}
			}

			// Both paths passed, so the first result stands for the pair.
			return checkResult;
		}

	public Task<ISupportCheckResult> TestConnectivityAsync(string fileShareUncPath, CancellationToken token)
		{
			// The token is only handed to Task.Run, which cancels the task if it has not started
			// yet. The work inside never checks the token.
			return Task.Run(() =>
									{
										// WaitAndRetry allows MaxHttpRetryAttempts retries and
										// sleeps 2^attempt seconds before each one, logging it;
										// with 3 attempts the waits are 2, 4 and 8 seconds. Once
										// the retries run out, Polly rethrows the last exception
										// and the task faults.
										var retryPolicy = Policy
											.Handle<Exception>()
											.WaitAndRetry(
														this.configuration.MaxHttpRetryAttempts,
														retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
														(exception, timespan) =>
														{
															var logMsg = "Retry - {TimeSpan} - FileShare Connectivity Test Failed.";
															this.transferLog.LogError(exception, logMsg, timespan);
														});

										return retryPolicy.Execute<ISupportCheckResult>(() =>
																{
																	var result = new SupportCheckResult();

																	// An empty path returns before the try block, so no
																	// test file cleanup runs and no retry happens.
																	if (string.IsNullOrEmpty(fileShareUncPath))
																	{
																		this.transferLog.LogError(FileShareStrings.PathIsNullOrEmptyExceptionMessage);
																		result.ErrorMessage = FileShareStrings.PathIsNullOrEmptyExceptionMessage;
																		result.IsSupported = false;
																		return result;
																	}

																	try
																	{
																		var rootPath = this.fileSystemService.GetPathRoot(fileShareUncPath);
																		// Only the root of the path is checked here. The
																		// full folder is tested by creating the file inside
																		// it below.
																		if (!this.fileSystemService.DirectoryExists(rootPath))
																		{
																			this.transferLog.LogError(FileShareStrings.FileShareDriveNotFoundExceptionMessage, fileShareUncPath, LogRedaction.OnPositions(0));
																			result.IsSupported = false;
																			result.ErrorMessage = "The drive or share is not available - check logs for more details.";
																			return result;
																		}

																		// Creating the stream and disposing it at once
																		// proves write access, so the empty body is enough.
																		using (var writer = this.fileSystemService.CreateNewFileStreamWithReadWriteAccess(this.fileSystemService.Combine(fileShareUncPath, this.testFileName)))
																		{
																		}
																		result.IsSupported = true;
																	}
																	catch (DirectoryNotFoundException)
																	{
																		this.transferLog.LogError(FileShareStrings.DirectoryCouldNotBeFoundExceptionMessage, fileShareUncPath, LogRedaction.OnPositions(0));
																		result.IsSupported = false;
																		result.ErrorMessage = "The Workspace's Default FileShare could not be found - check logs for more details.";
																	}
																	catch (UnauthorizedAccessException)
																	{
																		this.transferLog.LogError(FileShareStrings.DirectoryUnauthorizedAccessExceptionMessage, fileShareUncPath, LogRedaction.OnPositions(0));
																		result.IsSupported = false;
																		result.ErrorMessage = "You do not have authorization to access the FileShare - check logs for more details.";
																	}
																	catch (PathTooLongException)
																	{
																		this.transferLog.LogError(FileShareStrings.FileSharePathTooLongExceptionMessage, fileShareUncPath, LogRedaction.OnPositions(0));
																		result.IsSupported = false;
																		result.ErrorMessage = "The path is longer than allowed - check logs for more details.";
																	}
																	catch (IOException ex)
																	{
																		// DirectoryNotFoundException and
																		// PathTooLongException derive from IOException but
																		// are caught first, so only the remaining I/O errors
																		// land here. They are rethrown, which makes the
																		// retry policy try again, while other exceptions
																		// become an unsupported result.
																		this.transferLog.LogWarning(ex.Message, LogRedaction.OnPositions(0));
																		throw;
																	}
																	catch (Exception ex)
																	{
																		this.transferLog.LogError(ex.Message, LogRedaction.OnPositions(0));
																		result.ErrorMessage = "Unexpected exception - check logs for more details.";
																		result.IsSupported = false;
																	}
																	finally
																	{
																		// This runs on success, on every caught failure and
																		// on the root-not-found return, so a file created
																		// before a failure is removed. An exception thrown
																		// here also reaches the retry policy.
																		if (this.fileSystemService.FileExists(this.fileSystemService.Combine(fileShareUncPath, this.testFileName)))
																		{
																			this.fileSystemService.DeleteFile(this.fileSystemService.Combine(fileShareUncPath, this.testFileName));
																		}
																	}

																	return result;
																});
									}, token);
		}
	}
}
