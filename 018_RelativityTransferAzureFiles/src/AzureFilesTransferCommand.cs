namespace Relativity.Transfer.AzureFiles
{
	using System;
	using System.Collections.Concurrent;
	using System.Diagnostics.CodeAnalysis;
	using System.Globalization;
	using System.IO;
	using System.Threading;
	using System.Threading.Tasks;
	using Microsoft.Azure.Storage;
	using Microsoft.Azure.Storage.DataMovement;
	using Microsoft.Azure.Storage.File;
	using TransferException = Relativity.Transfer.TransferException;

	/// <summary>
	/// Transfers single file(s) between a local or shared file system and Azure Files.
	/// </summary>
	public class AzureFilesTransferCommand : TransferPathCommandBase
	{
		/// <summary>
		/// Static, so the lazy setup is serialized across all command instances.
		/// </summary>
		private static readonly object SyncRoot = new object();
		private readonly AzureFilesClientConfiguration configuration;
		/// <summary>
		/// Keyed by the upper-cased path, so directory lookups are case-insensitive.
		/// </summary>
		private readonly ConcurrentDictionary<string, CloudFileDirectory> fileDirectories = new ConcurrentDictionary<string, CloudFileDirectory>();
		private SingleTransferContext azureTransferContext;
		private CloudFileShare fileShare;
		private CloudStorageAccount storageAccount;

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesTransferCommand" /> class.
		/// </summary>
		/// <param name="log">The log.</param>
		/// <param name="request">The transfer request submitted.</param>
		/// <param name="jobService">The job service.</param>
		/// <param name="fileSystemService">The file system service.</param>
		/// <param name="configuration">The configuration.</param>
		/// <exception cref="ArgumentNullException"><paramref name="configuration" /> is <see langword="null" />.</exception>
		public AzureFilesTransferCommand(ITransferLog log, ITransferRequest request, ITransferJobService jobService, IFileSystemService fileSystemService, AzureFilesClientConfiguration configuration)
			: base(log, request, jobService, fileSystemService, configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			this.configuration = configuration;
		}

		/// <summary>
		/// Invokes immediately before <see cref="OnExecute" />.
		/// </summary>
		/// <param name="token">A cancellation token.</param>
		protected override void OnPreExecute(CancellationToken token)
		{
			// Validation runs first so that storageAccount is parsed before any execution builds
			// the file share.
			base.OnPreExecute(token);

			// Verify job level connectivity and configurability before starting.               
			this.ValidateRequiredConfiguration();

			// TransferManager.Configurations is process-wide, so these values apply to every
			// transfer in the process.
			TransferManager.Configurations.BlockSize = this.configuration.DmlBlockSize;
			TransferManager.Configurations.ParallelOperations = this.configuration.DmlParallelOperations;
		}

		/// <summary>
		/// Transfers a file between a local or shared file system and Azure Files.
		/// </summary>
		/// <param name="path">An AzureFiles <see cref="TransferPath" /> to transfer.</param>
		/// <param name="token">A cancellation token.</param>
		/// <returns>A <see cref="TransferPathResult" />.</returns>
		[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "There are numerous exceptions and exception types to check for improved error handling.")]
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reviewed OK.")]
		[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "This is an early prototype for the CollectR preview and will address later.")]
		protected override TransferPathResult OnExecute(TransferPath path, CancellationToken token)
		{
			if (path == null)
			{
				throw new ArgumentNullException("path");
			}

			// Setup for AzureFile upload.
			if (this.fileShare == null)
			{
				// Double-checked lock so that concurrent paths set up the share only once. It
				// depends on storageAccount from OnPreExecute.
				lock (SyncRoot)
				{
					if (this.fileShare == null)
					{
						this.SetupAzureFileShare();
					}
				}
			}

			// Setup for file transfer.
			if (this.azureTransferContext == null)
			{
				// The shared context is created once. Its progress handler is replaced on every
				// path.
				lock (SyncRoot)
				{
					if (this.azureTransferContext == null)
					{
						this.SetupAzureTransferContext();
					}
				}
			}

			// Setup progress reporting using custom events.
			this.azureTransferContext.ProgressHandler = new Progress<TransferStatus>((status) =>
				{
					// Progress is reported against the declared size in path.Bytes, not the size
					// of the stream.
					double progressPercentage = TransferHelper.CalculateByteLevelProgress(path.Bytes, status.BytesTransferred);
					this.PublishLargeFileProgress(path, status.BytesTransferred, path.Bytes, progressPercentage);
				});

			var result = new TransferPathResult { Path = path };

			// If TargetFileName is empty, get the SourceFileName to use it as the target name.
			string targetFileName = !string.IsNullOrEmpty(path.TargetFileName)
									? path.TargetFileName
									: this.FileSystemService.GetFileName(path.SourcePath);

			try
			{
				CloudFile fileInCloud;
				if (path.Direction == TransferDirection.Upload)
				{
					CloudFileDirectory cloudTargetDirectory = this.GetCloudFileDirectory(path.TargetPath, true);

					if (cloudTargetDirectory == null)
					{
						#pragma warning disable RCS1197
						throw new TransferException(
							string.Format(CultureInfo.CurrentCulture, Resources.AzureFilesStrings.AzureFilesTargetPathDirectoryConversionExceptionMessage, path.TargetPath),
							true);
						#pragma warning restore RCS1197
					}

					fileInCloud = cloudTargetDirectory.GetFileReference(targetFileName);

					// Upload to cloud.
					using (FileStream sourceStream = this.FileSystemService.CreateOpenFileStreamWithReadOnlyAccess(path.SourcePath))
					{
						result.StartTime = DateTime.Now;
						// Captured before the upload so the reported byte count is the size of the
						// source file.
						long bytesTransferred = sourceStream.Length;

						// Blocking call.
						TransferManager.UploadAsync(sourceStream, fileInCloud, null, this.azureTransferContext, token).Wait(token);

						result.EndTime = DateTime.Now;

						// A cancelled token marks the path Cancelled, even if the upload call
						// returned.
						result.Status = token.IsCancellationRequested
											? TransferPathStatus.Canceled
											: TransferPathStatus.Successful;
						result.BytesTransferred += bytesTransferred;

						this.PublishTransferStatistics(false);
						
						return result;
					}
				}

				// From here on the direction is download: the local target directory is created on
				// demand.
				if (!this.FileSystemService.DirectoryExists(path.TargetPath))
				{
					this.FileSystemService.CreateDirectory(path.TargetPath);
				}

				// Construct the target file path for local storage.
				var destinationFilePath = !string.IsNullOrEmpty(path.TargetFileName)
											? this.FileSystemService.Combine(path.TargetPath, path.TargetFileName)
											: this.FileSystemService.Combine(path.TargetPath, this.FileSystemService.GetFileName(path.SourcePath));


				// The cloud directory comes from the source path, whose directory is already
				// share-relative.
				string relativeCloudDirectoryPath = PathHelper.GetRelativePathDirectory(path.SourcePath);
				CloudFileDirectory cloudFileDirectory = this.GetCloudFileDirectory(relativeCloudDirectoryPath);
				if (cloudFileDirectory == null)
				{
					#pragma warning disable RCS1197
					throw new TransferException(
						string.Format(CultureInfo.CurrentCulture, Resources.AzureFilesStrings.AzureFilesTargetPathDirectoryConversionExceptionMessage, path.SourcePath),
						true);
					#pragma warning restore RCS1197
				}

				fileInCloud = cloudFileDirectory.GetFileReference(this.FileSystemService.GetFileName(path.SourcePath));

				// Download to a local directory.
				try
				{
					// Any failure inside this block deletes the partial local file and then
					// rethrows to the outer handlers.
					using (FileStream destinationLocalFileStream = this.FileSystemService.CreateNewFileStreamWithReadWriteAccess(destinationFilePath))
					{
						result.StartTime = DateTime.Now;

						// Blocking call.
						TransferManager.DownloadAsync(fileInCloud, destinationLocalFileStream, null, this.azureTransferContext, token).GetAwaiter().GetResult();

						result.EndTime = DateTime.Now;

						// Populate the results.
						result.Status = token.IsCancellationRequested
											? TransferPathStatus.Canceled
											: TransferPathStatus.Successful;
						result.BytesTransferred += destinationLocalFileStream.Length;
						result.Checksum = string.Empty;

						this.PublishTransferStatistics(false);
						
						return result;
					}
				}
				catch (Exception)
				{
					// Clean up the file.
					if (this.FileSystemService.FileExists(destinationFilePath))
					{
						this.FileSystemService.DeleteFile(destinationFilePath);
					}

					throw;
				}
			}
			catch (Microsoft.Azure.Storage.DataMovement.TransferException)
			{
				// Top level will handle these errors correctly.
				throw;
			}
			catch (FileNotFoundException fnfex)
			{
				// Error when reading from UNC path when the file is not found.
				this.Log.LogError(fnfex, "Could not find the {SourceFile} source file.", path.SourcePath);
				// A missing source file is recorded as a permanent issue and the path is Skipped,
				// not Failed.
				this.RegisterIssue(new TransferIssue
				{
					Attributes = this.GetWarningErrorAttribute() | IssueAttributes.Permanent,
					Code = fnfex.HResult,
					MaxRetryAttempts = this.MaxJobRetryAttempts,
					Message = fnfex.Message,
					Path = path,
					RetryAttempt = this.JobService.Statistics.RetryAttempt,
					Timestamp = DateTime.Now
				});

				result.Status = TransferPathStatus.Skipped;
				result.EndTime = DateTime.Now;
				return result;
			}
			catch (InvalidOperationException ioex)
			{
				this.Log.LogError(ioex, "A serious error occurred transferring the {SourceFile} source file.", path.SourcePath);

				TransferPathStatus status = TransferPathStatus.Failed;
				IssueAttributes attributes = this.GetWarningErrorAttribute();	

				var storageException = ioex.InnerException as StorageException;
				// A 404 from storage means the cloud file is absent, so the path is skipped
				// permanently. Other failures stay retryable as Failed.
				if (storageException != null && storageException.RequestInformation.HttpStatusCode == 404) // Not Found.
				{
					status = TransferPathStatus.Skipped;
					attributes |= IssueAttributes.Permanent;					
				}

				this.RegisterIssue(new TransferIssue
				{
					Attributes = attributes,
					Code = ioex.HResult,
					MaxRetryAttempts = this.MaxJobRetryAttempts,
					Message = ioex.Message,
					Path = path,
					RetryAttempt = this.JobService.Statistics.RetryAttempt,
					Timestamp = DateTime.Now
				});

				result.Status = status;
				result.EndTime = DateTime.Now;
				return result;
			}
			catch (UnauthorizedAccessException uaex)
			{
				return this.HandleUnauthorizedAccessException(path, uaex, result, this.configuration.MaxJobRetryAttempts);
			}
			catch (AggregateException aex)
			{
				// Flattened so that the log shows the first real inner error rather than a nested
				// aggregate.
				var flatAex = aex.Flatten();
				this.Log.LogError(flatAex.InnerException, "A serious error occurred transferring the {SourceFile} source file.", path.SourcePath);

				this.RegisterIssue(new TransferIssue
				{
					Attributes = this.GetWarningErrorAttribute(),
					Code = aex.HResult,
					MaxRetryAttempts = this.MaxJobRetryAttempts,
					Message = aex.Message,
					Path = path,
					RetryAttempt = this.JobService.Statistics.RetryAttempt,
					Timestamp = DateTime.Now
				});

				result.Status = TransferPathStatus.Failed;
				result.EndTime = DateTime.Now;
				return result;
			}
			catch (OperationCanceledException)
			{
				// Cancellation returns a result instead of throwing.
				this.HandleCancel(result);
				return result;
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "A serious error occurred transferring the {SourceFile} source file.", path.SourcePath);

				this.RegisterIssue(new TransferIssue
				{
					Attributes = this.GetWarningErrorAttribute(),
					Code = ex.HResult,
					MaxRetryAttempts = this.MaxJobRetryAttempts,
					Message = ex.Message,
					Path = path,
					RetryAttempt = this.JobService.Statistics.RetryAttempt,
					Timestamp = DateTime.Now
				});

				result.Status = TransferPathStatus.Failed;
				result.EndTime = DateTime.Now;
				return result;
			}
		}

		/// <summary>
		/// Invokes immediately after <see cref="OnExecute" />; called even when an exception is raised.
		/// </summary>
		/// <param name="token">A cancellation token.</param>
		protected override void OnPostExecute(CancellationToken token)
		{
			base.OnPostExecute(token);

			// Allow these to be garbage collected
			this.azureTransferContext = null;
			this.fileShare = null;
			this.fileDirectories.Clear();
		}

		private void SetupAzureFileShare()
		{
			CloudFileClient fileClient = this.storageAccount.CreateCloudFileClient();
			this.fileShare = fileClient.GetShareReference(this.configuration.FileShareName);
		}

		private void SetupAzureTransferContext()
		{
			this.azureTransferContext = new SingleTransferContext
											{
												ClientRequestId = this.Request.ClientRequestId.ToString(),
												LogLevel = LogLevel.Informational,
												ShouldOverwriteCallbackAsync = (source, destination) =>
												{
													// The overwrite decision is read from OverwriteFiles
													// at the time each file is checked.
													return Task.FromResult(this.OverwriteFiles);
												}
											};

			this.azureTransferContext.FileTransferred += (sender, args) =>
			{
				if (args.Exception != null)
				{
					this.Log.LogError(args.Exception, "The Azure file transfer for source '{Source}' failed.", args.Source);
				}
			};
			this.azureTransferContext.FileTransferred += (sender, args) =>
			{
				if (args.Exception != null)
				{
					this.Log.LogError(args.Exception, "The Azure blob transfer for source '{Source}' is not successful.", args.Source);
				}
			};
			this.azureTransferContext.FileFailed += (sender, args) =>
			{
				if (args.Exception != null)
				{
					this.Log.LogError(args.Exception, "The Azure blob transfer for source '{Source}' failed.", args.Source);
				}
				else
				{
					this.Log.LogError("The Azure blob transfer for source '{Source}' failed.", args.Source);
				}
			};
		}

		/// <summary>
		/// Resolves a <see cref="CloudFileDirectory"/> from a Azure File Share. 
		/// Can create new directories if they do not exist up to 500 directories -- this is an Azure Files limitation.
		/// </summary>
		/// <param name="path">The relative Azure File Share path (with no root).</param>
		/// <param name="createIfNotExists">If true, creates the directories if they do not exist.</param>
		/// <returns>The <see cref="CloudFileDirectory"/>; otherwise null.</returns>
		private CloudFileDirectory GetCloudFileDirectory(string path, bool createIfNotExists = false)
		{
			CloudFileDirectory dir = this.fileShare.GetRootDirectoryReference();

			// An empty path or "/" maps to the share root and is not cached.
			if (string.IsNullOrEmpty(path) || string.Compare(path, "/", StringComparison.OrdinalIgnoreCase) == 0)
			{
				return dir;
			}

			if (!this.fileDirectories.TryGetValue(path.ToUpperInvariant(), out CloudFileDirectory directory))
			{
				// Break down directory path and iterate to get sub-directory from the root directory.
				directory = dir;
				foreach (string subDir in path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
				{
					// Sub-directory reference.
					directory = directory.GetDirectoryReference(subDir);
					if (createIfNotExists)
					{
						// Directories are created parent before child, one level per segment.
						directory.CreateIfNotExists();
					}
				}

				// Cache the complete path; an existing entry for the same key is kept.
				var cacheKey = path.ToUpperInvariant().TrimEnd('/');
				// TryAdd keeps the first entry when concurrent callers resolve the same path.
				this.fileDirectories.TryAdd(cacheKey, directory);
			}

			return directory;
		}

		private void ValidateRequiredConfiguration()
		{
			if (string.IsNullOrEmpty(this.configuration.StorageAccountConnectionString))
			{
				throw new TransferException(Resources.AzureFilesStrings.AzureStorageAccountInfoNotProvidedErrorMessage, true);
			}

			if (string.IsNullOrEmpty(this.configuration.FileShareName))
			{
				throw new TransferException(Resources.AzureFilesStrings.AzureFileShareNameNotProvidedErrorMessage, true);
			}

			try
			{
				// Parse throws on a malformed string. Any failure is rewrapped as a
				// TransferException with the same message.
				this.storageAccount = CloudStorageAccount.Parse(this.configuration.StorageAccountConnectionString);
				if (this.storageAccount == null)
				{
					throw new TransferException(Resources.AzureFilesStrings.InvalidStorageAccountErrorMessage, true);
				}
			}
			catch (Exception ex)
			{
				throw new TransferException(Resources.AzureFilesStrings.InvalidStorageAccountErrorMessage, ex, true);
			}
		}
	}
}
