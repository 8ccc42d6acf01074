using Relativity.Transfer.AzureBlob.Resources;
using Microsoft.Azure.Storage;
using Microsoft.Azure.Storage.Blob;
using Microsoft.Azure.Storage.DataMovement;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.AzureBlob
{
	/// <summary>
	/// Represents an Azure Blob transfer command.
	/// </summary>
	public class AzureBlobTransferCommand : TransferPathCommandBase
	{
		private readonly AzureBlobClientConfiguration configuration;
		private SingleTransferContext azureTransferContext;
		private CloudBlobContainer blobContainer;
		private CloudStorageAccount storageAccount;
		private readonly ConcurrentDictionary<string, CloudBlobDirectory> blobDirectories = new ConcurrentDictionary<string, CloudBlobDirectory>();

		private static readonly object SyncRoot = new object();

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureBlobTransferCommand"/> class.
		/// </summary>
		/// <param name="log">The logger.</param>
		/// <param name="request">The transfer request.</param>
		/// <param name="jobService">The job service.</param>
		/// <param name="fileSystemService">The file system service.</param>
		/// <param name="configuration">The configuration.</param>
		public AzureBlobTransferCommand(
			ITransferLog log,
			ITransferRequest request,
			ITransferJobService jobService,
			IFileSystemService fileSystemService,
			AzureBlobClientConfiguration configuration)
			: base(log, request, jobService, fileSystemService, configuration)
		{
			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			this.configuration = configuration;
		}

		/// <summary>
		/// This method is called before the transfer command is started.
		/// Authentication occurs here.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		protected override void OnPreExecute(CancellationToken token)
		{
			base.OnPreExecute(token);

			this.ValidateRequredConfiguration();

			// These settings are process-wide on TransferManager, so they apply to every transfer
			// in the process, not only this command.
			TransferManager.Configurations.BlockSize = this.configuration.DmlBlockSize;
			TransferManager.Configurations.ParallelOperations = this.configuration.DmlParallelOperations;

			this.blobContainer = this.GetContainerReference();
			// A missing container is fatal here, before any file starts. The lazy re-creation in
			// OnExecute uses a non-fatal error.
			this.CheckBlobContainerNotNull(fatal: true);
		}

		/// <summary>
		/// This method is called by multiple-threads to transfer a file.
		/// </summary>
		/// <param name="path">The source and destination file path and metadata.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The transfer statistics for the file.</returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage(
			"Microsoft.Maintainability",
			"CA1502:AvoidExcessiveComplexity",
			Justification = "There are numerous exceptions and exception types to check for improved error handling.")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage(
			"Microsoft.Design",
			"CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Reviewed OK.")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage(
			"Microsoft.Maintainability",
			"CA1506:AvoidExcessiveClassCoupling",
			Justification = "This is an early prototype for the CollectR preview and will address later.")]
		protected override TransferPathResult OnExecute(TransferPath path, CancellationToken token)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			// We require separate initialization during execute because we are thread safe and volatile.
			if (this.blobContainer == null)
			{
				lock (SyncRoot)
				{
					if (this.blobContainer == null)
					{
						this.SetupAzureBlobContainer();
					}
				}
			}

			if (this.azureTransferContext == null)
			{
				lock (SyncRoot)
				{
					if (this.azureTransferContext == null)
					{
						this.SetupAzureTransferContext();
					}
				}
			}

			// Byte level progress is published through the DML progress handler.
			this.azureTransferContext.ProgressHandler = new Progress<Microsoft.Azure.Storage.DataMovement.TransferStatus>(status =>
			{
				var percentComplete = TransferHelper.CalculateByteLevelProgress(path.Bytes, status.BytesTransferred);
				this.PublishLargeFileProgress(path, status.BytesTransferred, path.Bytes, percentComplete);
			});

			TransferPathResult tpr = new TransferPathResult { Path = path };
			// For uploads the blob name is the target file name if one is set, otherwise the source file name.
			// Downloads always use the source file name as the blob name.
			string fileName = path.Direction == TransferDirection.Upload && !string.IsNullOrEmpty(path.TargetFileName) ?
				path.TargetFileName : this.FileSystemService.GetFileName(path.SourcePath);
			try
			{
				if (path.Direction == TransferDirection.Upload)
				{
					// Upload the file to blob container.
					// Construct blob reference in the storage container.
					CloudBlockBlob targetBlob = null;
					// An empty target path or "/" places the blob at the container root.
					if (string.IsNullOrEmpty(path.TargetPath) || string.Compare(path.TargetPath, "/", StringComparison.OrdinalIgnoreCase) == 0)
					{
						targetBlob = this.blobContainer.GetBlockBlobReference(fileName);
					}
					else
					{
						CloudBlobDirectory blobFolder = this.GetCloudBlobDirectory(path.TargetPath);
						if (blobFolder == null)
						{
							throw new TransferException(string.Format(
								CultureInfo.CurrentCulture,
								AzureBlobStrings.AzureBlobTargetPathDirectoryConversionExceptionMessage,
								path.TargetPath),
							true);
						}

						targetBlob = blobFolder.GetBlockBlobReference(fileName);
					}

					using (Stream stream = this.FileSystemService.CreateOpenFileStreamWithReadOnlyAccess(path.SourcePath))
					{
						tpr.StartTime = DateTime.Now;
						var totalBytes = stream.Length;

						// Upload a file to blob.
						TransferManager.UploadAsync(stream, targetBlob, null, this.azureTransferContext, token).Wait(token);
						tpr.EndTime = DateTime.Now;
						tpr.Status = token.IsCancellationRequested ? TransferPathStatus.Canceled : TransferPathStatus.Successful;
						// The byte count comes from the local stream length, not from DML
						// progress.
						tpr.BytesTransferred += totalBytes;

						// Publish transfer statistics after updating results.
						this.PublishTransferStatistics(warning: false);
						return tpr;
					}
				}
				else
				{
					if (!this.FileSystemService.DirectoryExists(path.TargetPath))
					{
						// Create the directories if they don't currently exist.
						this.FileSystemService.CreateDirectory(path.TargetPath);
					}

					// The local file takes the target file name when one is set, otherwise the
					// source file name.
					string targetFilePath = !string.IsNullOrEmpty(path.TargetFileName) ?
						this.FileSystemService.Combine(path.TargetPath, path.TargetFileName) :
						this.FileSystemService.Combine(path.TargetPath, this.FileSystemService.GetFileName(path.SourcePath));

					// Download the file from blob container.
					CloudBlockBlob targetBlob = null;
					// The blob folder is derived from the source path, while the blob name still
					// comes from fileName above.
					string relativeDir = PathHelper.GetRelativePathDirectory(path.SourcePath);
					if (string.IsNullOrEmpty(relativeDir) || string.Compare(relativeDir, "/", StringComparison.OrdinalIgnoreCase) == 0)
					{
						targetBlob = this.blobContainer.GetBlockBlobReference(fileName);
					}
					else
					{
						CloudBlobDirectory blobFolder = this.GetCloudBlobDirectory(relativeDir);
						if (blobFolder == null)
						{
							throw new TransferException(string.Format(
								CultureInfo.CurrentCulture,
								AzureBlobStrings.AzureBlobTargetPathDirectoryConversionExceptionMessage,
								path.SourcePath),
							true);
						}

						targetBlob = blobFolder.GetBlockBlobReference(fileName);
					}

					try
					{
						using (Stream stream = this.FileSystemService.CreateNewFileStreamWithReadWriteAccess(targetFilePath))
						{
							tpr.StartTime = DateTime.Now;

							// Download a file from blob.
							TransferManager.DownloadAsync(targetBlob, stream, null, this.azureTransferContext, token).GetAwaiter().GetResult();
							tpr.EndTime = DateTime.Now;
							tpr.Status = token.IsCancellationRequested ? TransferPathStatus.Canceled : TransferPathStatus.Successful;
							tpr.BytesTransferred += stream.Length;
							tpr.Checksum = string.Empty;

							// Publish transfer statistics after updating results.
							this.PublishTransferStatistics(warning: false);
							return tpr;
						}
					}
					catch (Exception)
					{
						// Removes a partially written download before the exception is rethrown to
						// the outer handlers.
						if (this.FileSystemService.FileExists(targetFilePath))
						{
							this.FileSystemService.DeleteFile(targetFilePath);
						}

						throw;
					}
				}
			}
			catch (Microsoft.Azure.Storage.DataMovement.TransferException)
			{
				// This is a fatal error that should be handled upstream.
				throw;
			}
			catch (FileNotFoundException ex)
			{
				this.Log.LogError(
					ex,
					"Could not find the {SourceFile} source file.",
					path.SourcePath);
				this.RegisterIssue(new TransferIssue
				{
					Attributes = this.GetWarningErrorAttribute() | IssueAttributes.FileNotFound,
					Code = ex.HResult,
					MaxRetryAttempts = this.MaxJobRetryAttempts,
					Message = ex.Message,
					Path = path,
					RetryAttempt = this.JobService.Statistics.RetryAttempt,
					Timestamp = DateTime.Now
				});

				tpr.Status = TransferPathStatus.Skipped;
				tpr.EndTime = DateTime.Now;
				return tpr;
			}
			catch (InvalidOperationException ex)
			{
				this.Log.LogError(
					ex,
					"A serious error occurred transferring the {SourceFile} source file.",
					path.SourcePath);

				TransferPathStatus status = TransferPathStatus.Failed;
				IssueAttributes attributes = this.GetWarningErrorAttribute();
				// A storage 404 wrapped in InvalidOperationException means the blob is missing, so
				// the file is ignored rather than failed.
				if (ex.InnerException is StorageException innerEx && innerEx.RequestInformation.HttpStatusCode == 404)
				{
					// Resource not found
					status = TransferPathStatus.Skipped;
					attributes |= IssueAttributes.FileNotFound;
				}

				this.RegisterIssue(new TransferIssue
				{
					Attributes = attributes,
					Code = ex.HResult,
					MaxRetryAttempts = this.MaxJobRetryAttempts,
					Message = ex.Message,
					Path = path,
					RetryAttempt = this.JobService.Statistics.RetryAttempt,
					Timestamp = DateTime.Now
				});

				tpr.Status = status;
				tpr.EndTime = DateTime.Now;
				return tpr;
			}
			catch (UnauthorizedAccessException ex)
			{
				return this.HandleUnauthorizedAccessException(path, ex, tpr, this.configuration.MaxJobRetryAttempts);
			}
			catch (AggregateException ex)
			{
				// AutoRest displays an awful souce exception, that contains the entire HTTP response.
				var flattenEx = ex.Flatten();
				this.Log.LogError(
					flattenEx.InnerException,
					"A serious error occurred transferring the {SourceFile} source file.",
					path.SourcePath);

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

				tpr.Status = TransferPathStatus.Failed;
				tpr.EndTime = DateTime.Now;
				return tpr;
			}
			catch (OperationCanceledException)
			{
				this.HandleCancel(tpr);
				return tpr;
			}
			catch (Exception ex)
			{
				this.Log.LogError(
					ex,
					"A serious error occurred transferring the {SourceFile} source file.",
					path.SourcePath);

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

				tpr.Status = TransferPathStatus.Failed;
				tpr.EndTime = DateTime.Now;
				return tpr;
			}
		}

		/// <summary>
		/// This method is called after the transfer command has completed.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		protected override void OnPostExecute(CancellationToken token)
		{
			base.OnPostExecute(token);

			// The Azure SDK maintains the blob directories locally and should match the directories already created.
			this.azureTransferContext = null;
			this.blobContainer = null;
			this.blobDirectories.Clear();
		}

		/// <summary>
		/// Configures the Azure blob container for reuse.
		/// </summary>
		private void SetupAzureBlobContainer()
		{
			this.blobContainer = this.GetContainerReference();
			this.CheckBlobContainerNotNull(fatal: false);
		}

		/// <summary>
		/// Set up the Azure transfer file context.
		/// </summary>
		private void SetupAzureTransferContext()
		{
			this.azureTransferContext = new SingleTransferContext
			{
				ClientRequestId = this.Request.ClientRequestId.ToString(),
				LogLevel = LogLevel.Informational, // Used to help find why silent crashes are happening.

				// Allows the user to explicitly set overwrite mode.
				ShouldOverwriteCallbackAsync = (object source, object destination) =>
				{
					// The overwrite decision is read at callback time, so it reflects the current
					// OverwriteFiles value.
					return Task.FromResult(this.OverwriteFiles);
				}
			};

			this.azureTransferContext.FileTransferred += (sender, args) =>
			{
				if (args.Exception != null)
				{
					// A previous delegate, e.g. ShouldOverwriteCallbackAsync threw an exception.
					this.Log.LogError(args.Exception, "The Azure file transfer for source '{Source}' is not successful.", args.Source);
				}
			};

			this.azureTransferContext.FileFailed += (sender, args) =>
			{
				if (args.Exception != null)
				{
					this.Log.LogError(args.Exception, "The Azure file transfer for source '{Source}' failed.", args.Source);
				}
				else
				{
					this.Log.LogError("The Azure file transfer for source '{Source}' failed.", args.Source);
				}
			};
		}

		private CloudBlobDirectory GetCloudBlobDirectory(string path)
		{
			// Keys are upper-cased, so directory lookups ignore case.
			if (!this.blobDirectories.TryGetValue(path.ToUpperInvariant(), out CloudBlobDirectory blobFolder))
			{
				// Builds nested directory references one segment at a time. An empty or slash-only
				// path leaves blobFolder null, which callers treat as an error.
				foreach (var relativeDir in path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
				{
					if (blobFolder != null)
					{
						blobFolder = blobFolder.GetDirectoryReference(relativeDir);
					}
					else
					{
						blobFolder = this.blobContainer.GetDirectoryReference(relativeDir);
					}
				}

				// Add mapping using the folder path as the key without the trailing file name.
				// Azure blob uses the forward slash character '/' as a delimiter to combine folder names.
				var targetFolder = path.ToUpperInvariant().TrimEnd('/');
				this.blobDirectories.TryAdd(targetFolder, blobFolder);
			}

			return blobFolder;
		}

		/// <summary>
		/// Gets a reference to the configured Azure blob container.
		/// </summary>
		/// <returns>The container reference.</returns>
		private CloudBlobContainer GetContainerReference()
		{
			CloudBlobContainer container = null;

			// SAS URI has been provided, use it
			// Couple of assumptions are being made here:
			// 1. The SAS URI has all permissions (whatever user has specified on UI) and full container access
			// 2. Container name has been specified explicitly in the SAS URI on UI - its more of a user validation here
			if (!string.IsNullOrEmpty(this.configuration.BlobContainerSasUri))
			{
				if (!Uri.TryCreate(this.configuration.BlobContainerSasUri, UriKind.Absolute, out Uri sasUri))
				{
					// We don't need to log here because the error is bubbled up to UI as notification
					throw new TransferException(AzureBlobStrings.SasUriIsNotWellFormedErrorMessage, true);
				}

				container = new CloudBlobContainer(sasUri);
			}

			if (container == null)
			{
				try
				{
					// Reached only when no SAS URI is set. Validation then requires a connection
					// string, so storageAccount has been parsed.
					CloudBlobClient blobClient = this.storageAccount.CreateCloudBlobClient();
					container = blobClient.GetContainerReference(this.configuration.BlobContainerName);
				}
				catch (Exception ex)
				{
					// We don't need to log here because the error is bubbled up to UI as notification
					throw new TransferException(
						string.Format(CultureInfo.CurrentCulture, AzureBlobStrings.RetrieveBlobContainerErrorMessage, this.configuration.BlobContainerName),
						ex,
						true);
				}
			}

			return container;
		}

		/// <summary>
		/// Validates the credentials are not null or empty and perfoms minimal validation.
		/// </summary>
		private void ValidateRequredConfiguration()
		{
			// Could be done via the ui but this is a backend exception due to use of cmdlets and API
			bool isConnectionStringValueSet = !string.IsNullOrEmpty(this.configuration.StorageAccountConnectionString);
			bool isBlobContainerNameValueSet = !string.IsNullOrEmpty(this.configuration.BlobContainerName);
			bool isSasUriValueSet = !string.IsNullOrEmpty(this.configuration.BlobContainerSasUri);

			// Either a SAS URI alone, or both a connection string and a container name, must be
			// supplied.
			if (!isSasUriValueSet && (!isConnectionStringValueSet || !isBlobContainerNameValueSet))
			{
				string errorMessage = AzureBlobStrings.BlobConnectionInfoNotProvidedErrorMessage;
				if (!isSasUriValueSet)
				{
					// The value for sas uri is not set - its only one of three options.
					errorMessage = !isConnectionStringValueSet ? AzureBlobStrings.AzureStorageAccountInfoNotProvidedErrorMessage : errorMessage;
				}

				throw new TransferException(errorMessage, fatal: true);
			}

			// The connection string is parsed even when a SAS URI is also set. A malformed one is
			// fatal in that case too.
			if (isConnectionStringValueSet)
			{
				try
				{
					this.storageAccount = CloudStorageAccount.Parse(this.configuration.StorageAccountConnectionString);
					if (this.storageAccount == null)
					{
						throw new TransferException(AzureBlobStrings.InvalidStorageAccountErrorMessage, fatal: true);
					}
				}
				catch (Exception ex)
				{
					throw new TransferException(AzureBlobStrings.InvalidStorageAccountErrorMessage, ex, fatal: true);
				}
			}
		}

		private void CheckBlobContainerNotNull(bool fatal)
		{
			if (this.blobContainer == null)
			{
				throw new TransferException(
					string.Format(CultureInfo.CurrentCulture, AzureBlobStrings.BlobContainerDoesNotExistErrorMessage, this.configuration.BlobContainerName),
					fatal);
			}
		}
	}
}
