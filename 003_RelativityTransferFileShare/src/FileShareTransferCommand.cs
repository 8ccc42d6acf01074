using System;
using System.IO;
using System.Threading;
using Relativity.Transfer.FileShare.Issues;
using Relativity.Transfer.FileShare.Paths;
using Relativity.Transfer.FileShare.Resources;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.FileShare
{
	/// <summary>
	/// The file share client's path command: copies each path through the file system, from the local
	/// folder to the file share on upload and back on download. A file goes to the target folder under
	/// its target file name (else its own name); a directory is copied into the target folder under its
	/// own name when the configuration copies directories, with its sub-directories when it copies those.
	/// </summary>
	internal sealed class FileShareTransferCommand : TransferPathCommandBase
	{
		private readonly FileShareClientConfiguration configuration;
		private readonly FilesharePathStatusResolver statusResolver;
		private readonly object statisticsLock = new object();

		public FileShareTransferCommand(ITransferLog log, ITransferRequest request, ITransferJobService jobService, IFileSystemService fileSystemService, FileShareClientConfiguration configuration)
			: base(log, request, jobService, fileSystemService, configuration)
		{
			this.configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
			this.statusResolver = new FilesharePathStatusResolver(new PathStatusResolver(configuration));
		}

		/// <inheritdoc />
		protected override TransferPathResult OnExecute(TransferPath path, CancellationToken token)
		{
			// Starts as Failed so that a path left by an unexpected branch reports a failure.
			TransferPathResult result = new TransferPathResult
			{
				Path = path,
				Status = TransferPathStatus.Failed,
				StartTime = DateTime.Now
			};

			if (token.IsCancellationRequested)
			{
				this.HandleCancel(result);
				return result;
			}

			try
			{
				int files;
				// Only an upload's paths get their attributes from the job, so a download's source folder is found here.
				if (path.PathAttributes.HasFlag(TransferPathAttributes.Directory) || this.FileSystemService.DirectoryExists(path.SourcePath))
				{
					if (!this.configuration.CopyDirectories)
					{
						this.Log.LogInformation("The '{SourcePath}' directory is skipped: copying directories is disabled.", path.SourcePath, LogRedaction.OnPositions(0));
						result.Status = TransferPathStatus.Skipped;
						result.EndTime = DateTime.Now;
						return result;
					}

					string name = this.FileSystemService.GetFileName(this.FileSystemService.TrimTrailingSlash(path.SourcePath));
					files = this.CopyDirectory(path, path.SourcePath, this.FileSystemService.Combine(path.TargetPath, name), result, token);
				}
				else
				{
					if (!this.FileSystemService.FileExists(path.SourcePath))
					{
						throw new FileNotFoundException(FileShareStrings.TransferCommandFileNotFoundCheckLogs, path.SourcePath);
					}

					string name = !string.IsNullOrEmpty(path.TargetFileName) ? path.TargetFileName : this.FileSystemService.GetFileName(path.SourcePath);
					files = this.CopyFile(path, path.SourcePath, this.FileSystemService.Combine(path.TargetPath, name), result, token);
					if (files == 0)
					{
						result.Status = TransferPathStatus.Skipped;
						result.EndTime = DateTime.Now;
						return result;
					}
				}

				lock (this.statisticsLock)
				{
					this.JobService.Statistics.TotalTransferredFiles += files;
				}

				this.PublishTransferStatistics(false);
				result.Status = token.IsCancellationRequested ? TransferPathStatus.Canceled : TransferPathStatus.Successful;
				result.EndTime = DateTime.Now;
				return result;
			}
			catch (OperationCanceledException)
			{
				this.HandleCancel(result);
				return result;
			}
			catch (UnauthorizedAccessException e)
			{
				return this.HandleUnauthorizedAccessException(path, e, result, this.MaxJobRetryAttempts);
			}
			catch (Exception e) when (e is FileNotFoundException || e is DirectoryNotFoundException)
			{
				// A missing source is the path's issue, not the job's: it is counted as not found
				// and retried only when the configuration retries missing files.
				this.Log.LogError(e, "The '{SourcePath}' source path cannot be found.", path.SourcePath, LogRedaction.OnPositions(0));
				IssueAttributes attributes = IssueAttributes.Io | IssueAttributes.File | IssueAttributes.FileNotFound
				                             | (this.FileNotFoundErrorsDisabled ? IssueAttributes.Warning : this.GetWarningErrorAttribute());
				this.PublishTransferIssue(path, attributes, e);
				result.Status = TransferPathStatus.FileNotFound;
				result.EndTime = DateTime.Now;
				return result;
			}
			catch (Exception e) when (!ExceptionHelper.IsFatalException(e))
			{
				TransferPathStatus status = this.statusResolver.Resolve(e);
				this.Log.LogError(e, "Error occurred during {0} of path '{1}' with target name '{2}' to destination '{3}'", this.Request.Direction.ToString(), path.SourcePath, path.TargetFileName ?? string.Empty, path.TargetPath, LogRedaction.OnPositions(1, 2, 3));
				this.PublishTransferIssue(path, this.GetIssueAttributes(e, status), e);

				// Fatal ends the whole transfer; any other status is this path's alone.
				if (status == TransferPathStatus.Fatal)
				{
					throw new TransferException(FileshareErrorHelper.GetErrorMessage(path, e), e, true);
				}

				result.Status = status;
				result.EndTime = DateTime.Now;
				return result;
			}
		}

		/// <summary>
		/// Copies the directory's files into the target directory, and its sub-directories when the
		/// configuration copies them; returns the number of files copied.
		/// </summary>
		private int CopyDirectory(TransferPath path, string sourceDirectory, string targetDirectory, TransferPathResult result, CancellationToken token)
		{
			this.FileSystemService.CreateDirectory(targetDirectory);
			int files = 0;
			foreach (FileItem file in this.FileSystemService.EnumerateFiles(sourceDirectory))
			{
				token.ThrowIfCancellationRequested();
				files += this.CopyFile(path, file.FullName, this.FileSystemService.Combine(targetDirectory, this.FileSystemService.GetFileName(file.FullName)), result, token);
			}

			if (this.configuration.CopySubDirectories)
			{
				foreach (FolderItem folder in this.FileSystemService.EnumerateDirectories(sourceDirectory))
				{
					files += this.CopyDirectory(path, folder.FullName, this.FileSystemService.Combine(targetDirectory, folder.Name), result, token);
				}
			}

			this.PreserveDirectoryDates(sourceDirectory, targetDirectory);
			return files;
		}

		/// <summary>
		/// Copies one file in chunks of the configured file system chunk size, publishing large-file
		/// progress; returns 1, or 0 when the target exists and overwriting is disabled.
		/// </summary>
		private int CopyFile(TransferPath path, string sourceFile, string targetFile, TransferPathResult result, CancellationToken token)
		{
			if (!this.OverwriteFiles && this.FileSystemService.FileExists(targetFile))
			{
				this.Log.LogWarning("The '{TargetFile}' target file exists and overwriting is disabled.", targetFile, LogRedaction.OnPositions(0));
				this.RegisterIssue(this.CreateIssueBuilder()
					.CreateFromErrorMessage(FileShareStrings.TransferCommandOverwriteExceptionMessage)
					.FromPath(path)
					.WithAttributes(IssueAttributes.File | IssueAttributes.Overwrite | IssueAttributes.Warning)
					.WithMaxRetryAttempts(this.MaxJobRetryAttempts)
					.WithRetryAttempt(this.JobService.Statistics.RetryAttempt)
					.Build());
				return 0;
			}

			string targetDirectory = this.FileSystemService.GetDirectoryName(targetFile);
			if (!string.IsNullOrEmpty(targetDirectory) && !this.FileSystemService.DirectoryExists(targetDirectory))
			{
				this.FileSystemService.CreateDirectory(targetDirectory);
			}

			LargeFileProgress progress = this.LargeFileProgressProvider != null ? new LargeFileProgress(this.OnLargeFileProgress, this.LargeFileProgressRateSeconds) : null;
			byte[] buffer = new byte[Math.Max(this.configuration.FileSystemChunkSize, 4096)];
			try
			{
				using (Stream source = this.FileSystemService.CreateOpenFileStreamWithReadOnlyAccess(sourceFile))
				using (Stream target = this.FileSystemService.CreateNewFileStreamWithReadWriteAccess(targetFile))
				{
					long totalBytes = source.Length;
					long copied = 0;
					int read;
					while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
					{
						token.ThrowIfCancellationRequested();
						target.Write(buffer, 0, read);
						copied += read;
						result.BytesTransferred += read;
						lock (this.statisticsLock)
						{
							this.JobService.Statistics.TotalTransferredBytes += read;
						}

						progress?.Report(new LargeFileProgressEventArgs(path, copied, totalBytes, TransferHelper.CalculateByteLevelProgress(totalBytes, copied)));
					}
				}
			}
			catch (Exception)
			{
				// A partly written target is removed so that a retry starts over.
				if (this.FileSystemService.FileExists(targetFile))
				{
					this.FileSystemService.DeleteFile(targetFile);
				}

				throw;
			}

			if (this.configuration.PreserveDates)
			{
				this.FileSystemService.SetFileCreationTime(targetFile, this.FileSystemService.GetFileCreationTime(sourceFile));
				this.FileSystemService.SetFileLastWriteTime(targetFile, this.FileSystemService.GetFileLastWriteTime(sourceFile));
				this.FileSystemService.SetFileLastAccessTime(targetFile, this.FileSystemService.GetFileLastAccessTime(sourceFile));
			}

			return 1;
		}

		private void PreserveDirectoryDates(string sourceDirectory, string targetDirectory)
		{
			if (!this.configuration.PreserveDates)
			{
				return;
			}

			DirectoryInfo source = new DirectoryInfo(sourceDirectory);
			this.FileSystemService.SetDirectoryCreationTime(targetDirectory, source.CreationTime);
			this.FileSystemService.SetDirectoryLastWriteTime(targetDirectory, source.LastWriteTime);
			this.FileSystemService.SetDirectoryLastAccessTime(targetDirectory, source.LastAccessTime);
		}

		private IFileshareTransferIssueBuilder CreateIssueBuilder()
		{
			return new FileshareTransferIssueBuilder(new RetryablePathStatusChecker(this.configuration), this.statusResolver);
		}

		private IssueAttributes GetIssueAttributes(Exception exception, TransferPathStatus status)
		{
			IssueAttributes attributes = IssueAttributes.File | (status == TransferPathStatus.Fatal ? IssueAttributes.Error : this.GetWarningErrorAttribute());
			if (status == TransferPathStatus.BadPathError)
			{
				attributes |= IssueAttributes.InvalidPath;
				if (exception is PathTooLongException)
				{
					attributes |= IssueAttributes.LongPath;
				}
			}
			else if (exception is IOException)
			{
				attributes |= IssueAttributes.Io | IssueAttributes.StorageReadWrite;
				if (FileshareErrorHelper.IsDiskFull(exception))
				{
					attributes |= IssueAttributes.StorageOutOfSpace;
				}
			}

			return attributes;
		}

		private void PublishTransferIssue(TransferPath path, IssueAttributes attributes, Exception exception)
		{
			// Each issue records the configured maximum retries and the job's current retry
			// attempt, so it can be judged against the retry limit.
			ITransferIssue issue = this.CreateIssueBuilder()
				.CreateFromException(path, exception)
				.WithAttributes(attributes)
				.WithMaxRetryAttempts(this.MaxJobRetryAttempts)
				.WithRetryAttempt(this.JobService.Statistics.RetryAttempt)
				.Build();
			this.RegisterIssue(issue);
		}
	}
}
