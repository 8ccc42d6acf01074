namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Transfer.Resources;

	/// <summary>Represents the base implementation of a connection service.</summary>
	public abstract class ConnectionServiceBase : IDisposable
	{
		/// <summary>
		/// This is concurrent because detail entries can be added from async test steps and are
		/// handed to every result returned.
		/// </summary>
		private readonly ConcurrentDictionary<string, object> healthCheckDetail;
		private TempDirectory tempDir;
		private bool disposed;

		/// <summary>Initializes a new instance of the <see cref="Relativity.Transfer.ConnectionServiceBase" /> class.</summary>
		/// <param name="connectionInfo">
		/// The execution source Relativity Instance connection information.
		/// </param>
		/// <param name="configuration">
		/// The client configuration settings.
		/// </param>
		/// <param name="fileSystemService">The file system service.</param>
		/// <param name="log">
		/// The transfer log used to write log entries.
		/// </param>
		/// <param name="context">
		/// The diagnostics context used to publish status messages.
		/// </param>
		protected ConnectionServiceBase(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IFileSystemService fileSystemService, ITransferLog log, DiagnosticsContext context)
		{
			// set the connection args
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (fileSystemService == null)
			{
				throw new ArgumentNullException(nameof(fileSystemService));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			if (context == null)
			{
				throw new ArgumentNullException(nameof(context));
			}

			this.ConnectionInfo = connectionInfo;
			this.Configuration = configuration;
			this.Context = context;
			this.Log = log;
			this.FileSystemService = fileSystemService;
			this.healthCheckDetail = new ConcurrentDictionary<string, object>();

			// prepare a temp file
			this.TempFileId = Guid.NewGuid();
			// The temp file path is taken at construction, so the upload content is written to
			// this same path and Dispose deletes it.
			this.TempFile = this.FileSystemService.GetTempFileName();
		}

		/// <summary>Gets the client identifier.</summary>
		/// <value>The client identifier.</value>
		public abstract Guid ClientId { get; }

		/// <summary>Gets the display name of the client being checked.</summary>
		/// <value>The display name of the client being checked.</value>
		public abstract string ClientDisplayName { get; }

		/// <summary>Gets the Relativity instance connection information.</summary>
		/// <value>The connection information value.</value>
		protected RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>Gets the client configuration settings.</summary>
		/// <value>The configuration values.</value>
		protected ClientConfiguration Configuration { get; }

		/// <summary>Gets the diagnostics context.</summary>
		/// <value>The context value.</value>
		protected DiagnosticsContext Context { get; }

		/// <summary>Gets the file system service.</summary>
		/// <value>The file system service.</value>
		protected IFileSystemService FileSystemService { get; }

		/// <summary>Gets a temp file identifier.</summary>
		/// <value>The temp file identifier.</value>
		protected Guid TempFileId { get; }

		/// <summary>Gets the temp file path.</summary>
		/// <value>The temp file path.</value>
		protected string TempFile { get; }

		/// <summary>Gets the transfer log.</summary>
		/// <value>The log service.</value>
		protected ITransferLog Log { get; }

		/// <summary>Test connection implementation.</summary>
		/// <returns>A connection check result.</returns>
		public Task<IConnectionCheckResult> ExecConnectionCheckAsync()
		{
			return this.ExecConnectionCheckAsync(CancellationToken.None);
		}

		/// <summary>Test connection implementation.</summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>A connection check result.</returns>
		public virtual async Task<IConnectionCheckResult> ExecConnectionCheckAsync(CancellationToken token)
		{
			// send start notification
			string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckStartMessage, this.ClientDisplayName);
			// The start message is published before the try block, so it is sent even when a later
			// step throws.
			WriteStatusMessage(message);

			// The steps run in order and the first failure stops the rest; download runs only
			// after upload succeeds.
			try
			{
				// run pre tests
				await RunPreTestsAsync(token).ConfigureAwait(false);

				// test ports
				await RunPortsTestAsync(token).ConfigureAwait(false);

				// upload test
				await RunUploadTestAsync(token).ConfigureAwait(false);

				// download test
				await RunDownloadTestAsync(token).ConfigureAwait(false);

				// notify the success
				string completedMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckPassedMessage, this.ClientDisplayName);
				WriteStatusMessage(completedMessage);

				// The shared detail dictionary is passed by reference, so entries added after the
				// check still appear in this result.
				return new ConnectionCheckResult(healthCheckDetail)
				{
					ClientId = this.ClientId, 
					IsSuccessful = true
				};
			}
			catch (TransferException tex)
			{
				// TransferException is reported by its message alone, without the extra exception
				// status line the general catch publishes.
				WriteErrorMessage(tex.Message);
				string failedMessage = string.Format(CultureInfo.InvariantCulture, CoreStrings.ConnectionCheckFailedMessage, this.ClientDisplayName);
				WriteStatusMessage(failedMessage);
				return new ConnectionCheckResult(healthCheckDetail)
				{
					ClientId = this.ClientId,
					IsSuccessful = false,
					Message = tex.Message
				};
			}
			catch (OperationCanceledException)
			{
				// Cancellation is returned as an unsuccessful result rather than rethrown.
				string cancellationMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckCancellationRequestMessage);
				WriteStatusMessage(cancellationMessage);
				return new ConnectionCheckResult(healthCheckDetail)
				{
					ClientId = this.ClientId,
					IsSuccessful = false,
					Message = cancellationMessage
				};
			}
			catch (Exception ex)
			{
				string exceptionMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckExceptionMessage, this.ClientDisplayName);
				WriteStatusMessage(exceptionMessage);
				WriteErrorMessage(ex.Message);
				string failedMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckFailedMessage, this.ClientDisplayName);
				WriteStatusMessage(failedMessage);
				return new ConnectionCheckResult(healthCheckDetail)
				{
					ClientId = this.ClientId,
					IsSuccessful = false,
					Message = ex.Message
				};
			}
			finally
			{
				// An empty status message is always published last, whatever the outcome.
				WriteStatusMessage(string.Empty);
			}
		}

		/// <summary>
		/// Performs the actual transfer client upload test.
		/// </summary>
		/// <param name="token">
		/// The task cancellation token.
		/// </param>
		protected abstract Task TestUploadAsync(CancellationToken token);

		/// <summary>
		/// Performs the actual transfer client download test.
		/// </summary>
		/// <param name="token">
		/// The task cancellation token.
		/// </param>
		protected abstract Task TestDownloadAsync(CancellationToken token);

		/// <summary>
		/// Wraps the transfer client upload test.
		/// </summary>
		/// <param name="token">
		/// The task cancellation token.
		/// </param>
		/// <returns>
		/// The representing asynchronous operation.
		/// </returns>
		protected async Task RunUploadTestAsync(CancellationToken token)
		{
			// notify
			string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckUploadMessage, ClientDisplayName);
			WriteStatusMessage(message);
			
			// create a test file
			CreateTestUploadFile();

			// run the test
			await TestUploadAsync(token).ConfigureAwait(false);

			// notify
			string completedMessage = string.Format(CultureInfo.InvariantCulture, CoreStrings.ConnectionCheckUploadSuccessMessage, ClientDisplayName);
			WriteStatusMessage(completedMessage);
		}

		/// <summary>
		/// Wraps the transfer client download test.
		/// </summary>
		/// <param name="token">
		/// The task cancellation token.
		/// </param>
		/// <returns>
		/// The representing asynchronous operation.
		/// </returns>
		protected async Task RunDownloadTestAsync(CancellationToken token)
		{
			// notify
			string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckDownloadMessage, ClientDisplayName);
			WriteStatusMessage(message);
			
			// run the test
			await TestDownloadAsync(token).ConfigureAwait(false);

			// notify
			string completedMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckDownloadSuccessMessage, ClientDisplayName);
			WriteStatusMessage(completedMessage);
		}

		/// <summary>
		/// Optional pre-tests.
		/// </summary>
		/// <param name="token">
		/// The task cancellation token.
		/// </param>
		/// <returns>
		/// The representing asynchronous operation.
		/// </returns>
		protected virtual Task RunPreTestsAsync(CancellationToken token)
		{
			// By default there are no pre-tests, and the step completes at once.
			return Task.FromResult(true);
		}

		/// <summary>
		/// Optional port test.
		/// </summary>
		/// <param name="token">
		/// The task cancellation token.
		/// </param>
		/// <returns>
		/// The representing asynchronous operation.
		/// </returns>
		protected virtual Task RunPortsTestAsync(CancellationToken token)
		{
			return Task.FromResult(true);
		}

		/// <summary>
		/// Writes a status message.
		/// </summary>
		/// <param name="message">
		/// The message to publish.
		/// </param>
		/// <param name="args">
		/// The optional message format arguments.
		/// </param>
		protected void WriteStatusMessage(string message, params object[] args)
		{
			string interpolatedText = message;
			// Formatting is applied only when arguments are given, so text containing braces and
			// no args is published as is.
			if ((args != null) && (args.Length > 0))
			{
				try
				{
					// A malformed format string falls back to the raw message instead of throwing
					// out of the status path.
					interpolatedText = string.Format(CultureInfo.CurrentCulture, message, args);
				}
				catch (FormatException)
				{
				}
			}

			// present it to the UI
			Context?.PublishStatusMessage(ClientId, interpolatedText);
		}

		/// <summary>
		/// Writes an error status message.
		/// </summary>
		/// <param name="message">
		/// The message to publish.
		/// </param>
		/// <param name="args">
		/// The optional message format arguments.
		/// </param>
		protected void WriteErrorMessage(string message, params object[] args)
		{
			string interpolatedText = message;
			if ((args != null) && (args.Length > 0))
			{
				try
				{
					interpolatedText = string.Format(CultureInfo.CurrentCulture, message, args);
				}
				catch (FormatException)
				{
				}
			}
			
			// present it to the UI
			Context?.PublishStatusMessage(ClientId, "Error : " + interpolatedText);
		}

		/// <summary>
		/// Gets a writable temp folder for the client.
		/// </summary>
		/// <returns>
		/// The temp folder used to perform the transfer.
		/// </returns>
		protected TempDirectory GetTempDirectory()
		{
			// The directory is created lazily on first use and then reused; this is not
			// thread-safe.
			if (this.tempDir == null)
			{
				this.tempDir = new TempDirectory();
				this.tempDir.Create();
			}

			return this.tempDir;
		}

		/// <summary>
		/// Adds a key value pair to health check information.
		/// </summary>
		/// <param name="key">
		/// The key of Health Check information.
		/// </param>
		/// <param name="value">
		/// The value of Health Check information.
		/// </param>
		protected void AddClientInfoToHealthCheck(string key, object value)
		{
			if (string.IsNullOrEmpty(key))
			{
				throw new ArgumentNullException(nameof(key));
			}

			// TryAdd keeps the first value for a key; later values for the same key are silently
			// dropped.
			this.healthCheckDetail.TryAdd(key, value);
		}

		/// <summary>
		/// Adds a key value collection to health check information.
		/// </summary>
		/// <param name="keyValuePair">
		/// The key value collection of Health Check information.
		/// </param>
		protected void AddClientInfoToHealthCheck(IDictionary<string, object> keyValuePair)
		{
			if (keyValuePair == null)
			{
				throw new ArgumentNullException(nameof(keyValuePair));
			}

			foreach (KeyValuePair<string, object> keyValue in keyValuePair)
			{
				// Null keys are not checked here; ConcurrentDictionary throws on a null key.
				this.healthCheckDetail.TryAdd(keyValue.Key, keyValue.Value);
			}
		}

		/// <summary>
		/// Writes repeated copies of a fixed paragraph to TempFile so the upload test has a file of
		/// non-trivial size.
		/// </summary>
		private void CreateTestUploadFile()
		{
			// ensure the temp file is big enough
			int paragraphSize = 8000 /
			                    "Lorem ipsum dolor sit amet, consectetur adipisicing elit, sed do eiusmod tempor incididunt ut labore et dolore magna aliqua. Ut enim ad minim veniam, quis nostrud exercitation ullamco laboris nisi ut aliquip ex ea commodo consequat. Duis aute irure dolor in reprehenderit in voluptate velit esse cillum dolore eu fugiat nulla pariatur. Excepteur sint occaecat cupidatat non proident, sunt in culpa qui officia deserunt mollit anim id est laborum.".Length;
			string lines = string.Join(
				Environment.NewLine,
				new int[paragraphSize].Select(
					i =>
						"Lorem ipsum dolor sit amet, consectetur adipisicing elit, sed do eiusmod tempor incididunt ut labore et dolore magna aliqua. Ut enim ad minim veniam, quis nostrud exercitation ullamco laboris nisi ut aliquip ex ea commodo consequat. Duis aute irure dolor in reprehenderit in voluptate velit esse cillum dolore eu fugiat nulla pariatur. Excepteur sint occaecat cupidatat non proident, sunt in culpa qui officia deserunt mollit anim id est laborum."));

			this.FileSystemService.WriteAllText(this.TempFile, lines);
		}

		/// <summary>
		/// Only the managed path cleans up; there is no finalizer, so nothing runs when disposing
		/// is false.
		/// </summary>
		private void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					this.CleanTempFile();
				}

				this.disposed = true;
			}
		}

		private void CleanTempFile()
		{
			try
			{
				// The temp directory is disposed first, and the finally block still deletes the
				// temp file if that throws.
				this.tempDir?.Dispose();
			}
			finally
			{
				if (this.FileSystemService.FileExists(this.TempFile))
				{
					this.FileSystemService.DeleteFile(this.TempFile);
				}
			}
		}

		/// <summary>Dispose of the resources.</summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
