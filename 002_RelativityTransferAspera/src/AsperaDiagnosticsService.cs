using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.Transfer.Aspera.Resources;

namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Represents the Transfer API Aspera support diagnostics.
	/// </summary>
	internal class AsperaDiagnosticsService
	{
		/// <summary>
		/// Gets or sets the maximum amount of time (in seconds) the supporting resources can take before timing out.
		/// </summary>
		public int MaxTimeoutSeconds
		{
			get;
			set;
		}

		private const int SuccessfulExitCode = 0;
		public const int DefaultMaxTimeoutSeconds = 120;
		public const string AsperaLogFileName = @"aspera-scp-transfer.log";

		private readonly AsperaClientConfiguration configuration;
		private readonly DiagnosticsContext diagnosticContext;
		private readonly IFileSystemService fileSystemService;
		private readonly RelativityConnectionInfo relativityConnectionInfo;
		private readonly AsperaCredential asperaCredential;
		private readonly ITransferLog transferLog;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaDiagnosticsService"/> class.
		/// </summary>
		/// <param name="relativityConnectionInfo">The Relativity instance connection information.</param>
		/// <param name="configuration">The Aspera configuration.</param>
		/// <param name="context">The Aspera diagnostics context.</param>
		/// <param name="fileSystemService">The file system service.</param>
		/// <param name="log">The logger.</param>
		public AsperaDiagnosticsService(RelativityConnectionInfo relativityConnectionInfo, AsperaClientConfiguration configuration, DiagnosticsContext context, IFileSystemService fileSystemService, ITransferLog log)
		{
			if (relativityConnectionInfo == null)
			{
				throw new ArgumentNullException(nameof(relativityConnectionInfo));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (context == null)
			{
				throw new ArgumentNullException(nameof(context));
			}

			if (fileSystemService == null)
			{
				throw new ArgumentNullException(nameof(fileSystemService));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			// Set before any test runs, so a caller can change MaxTimeoutSeconds after
			// construction and before calling a test method.
			MaxTimeoutSeconds = DefaultMaxTimeoutSeconds;
			this.relativityConnectionInfo = relativityConnectionInfo;
			this.configuration = configuration;
			diagnosticContext = context;
			this.fileSystemService = fileSystemService;
			transferLog = log;
			asperaCredential = new AsperaCredential(configuration.Credential);
		}

		/// <summary>
		/// Performs a test connection against an Aspera server.
		/// </summary>
		/// <param name="token">The token monitor for cancellation requests.</param>
		/// <returns>
		/// The task result containing the test results.
		/// </returns>
		public Task<Transfer.ISupportCheckResult> TestConnectivityAsync(CancellationToken token)
		{
			return TestConnectivityAsync(this.configuration.TestConnectionDestinationPath, token);
		}

		/// <summary>
		/// Performs a test connection against an Aspera server.
		/// </summary>
		/// <param name="targetPath">The target path.</param>
		/// <param name="token">The token monitor for cancellation requests.</param>
		/// <returns>
		/// The task result containing the test results.
		/// </returns>
		public Task<Transfer.ISupportCheckResult> TestConnectivityAsync(string targetPath, CancellationToken token)
		{
			// This is checked before Task.Run, so an empty path throws synchronously to the caller
			// instead of faulting the returned task.
			if (string.IsNullOrEmpty(targetPath))
			{
				throw new ArgumentNullException(nameof(targetPath));
			}

			async Task<Transfer.ISupportCheckResult> TestConnectivityAsync()
			{
				// Disposing the temp directory removes the local test file, the downloaded copy
				// and the engine log together.
				using (TempDirectory tempDirectory = new TempDirectory())
				{
					SupportCheckResult supportCheckResult = new SupportCheckResult();

					// Step 1: Create the test file.
					tempDirectory.Create();
					string fileName = GetTestUploadFileName();
					TransferPath uploadTestFile = new TransferPath
					{
						SourcePath = CreateTestUploadFile(tempDirectory, fileName),
						TargetPath = targetPath,
						Direction = TransferDirection.Upload,
					};

					// Step 2: Upload the test file.
					await PerformZeroByteTransferAsync(tempDirectory, uploadTestFile, supportCheckResult, considerDeleteTestfile: false, token: token).ConfigureAwait(false);

					// Step 3: Attempt to download the test file if the upload transfer was successful.
					if (string.IsNullOrEmpty(supportCheckResult.ErrorMessage))
					{
						// Technical note: The FASP download transfer will create a 31 byte test file with the same file name that was just uploaded.
						// To avoid overwriting the SCP destination directory test file with a 31 byte file, the test file will be downloaded to a system
						// temp directory and the SCP download directory will remain unchanged (unless the FASP download transfer fails). Otherwise, a newly
						// created 8KB+ test file will be overwritten with a new 31 byte test file.
						TransferPath downloadTestFile = new TransferPath
						{
							SourcePath = PathHelper.CombineUnix(targetPath, fileName),
							TargetPath = tempDirectory.Directory,
							Direction = TransferDirection.Download,
						};

						// Only this download leg asks for the remote test file to be deleted, so
						// the file uploaded in step 2 stays on the server until it has been
						// downloaded.
						await PerformZeroByteTransferAsync(
								tempDirectory,
								downloadTestFile,
								supportCheckResult,
								considerDeleteTestfile: true,
								token: token)
							.ConfigureAwait(false);

						// Sanity check the FASP error stream flooring issue where the exit code of 0 is masking actual failures.
						if (string.IsNullOrEmpty(supportCheckResult.ErrorMessage))
						{
							// The download targets the temp directory, and the engine keeps the
							// remote file name, so the copy is expected at directory + fileName.
							string downloadedTestFilePath = System.IO.Path.Combine(tempDirectory.Directory, fileName);
							if (!System.IO.File.Exists(downloadedTestFilePath))
							{
								LogInformation($"The FASP download transfer succeeded but the test file '{downloadedTestFilePath}' doesn't exist.");
								supportCheckResult.IsSupported = false;
								supportCheckResult.ErrorMessage =
									string.Format(
										CultureInfo.CurrentCulture,
										AsperaStrings.AsperaTestConnectionFileNotFoundExceptionMessage,
										GetHostName());
							}
						}
						else
						{
							// Port checks run only after a transfer has failed, to narrow down the
							// cause.
							TestPorts(supportCheckResult, token);
						}
					}
					else
					{
						TestPorts(supportCheckResult, token);
					}

					return supportCheckResult;
				}
			}

			// The token only prevents the start of the work. Once running, each step checks the
			// token itself and returns early without setting an error.
			return Task.Run(TestConnectivityAsync, token);
		}

		/// <summary>
		/// Performs a port connection test against an Aspera server.
		/// </summary>
		/// <param name="token">The token monitor for cancellation requests.</param>
		/// <returns>
		/// The task result containing the test results.
		/// </returns>
		public Task<Transfer.ISupportCheckResult> TestPortsAsync(CancellationToken token)
		{
			SupportCheckResult supportCheckResult = new SupportCheckResult();
			return Task.Run(
				() =>
				{
					TestPorts(supportCheckResult, token);
					return (Transfer.ISupportCheckResult)supportCheckResult;
				},
				token);
		}

		/// <summary>
		/// Performs a FASP upload test against an Aspera server.
		/// </summary>
		/// <param name="tempDirectory">The temporary directory.</param>
		/// <param name="sourcePath">The source path.</param>
		/// <param name="destinationPath">The destination path.</param>
		/// <param name="token">The token monitor for cancellation requests.</param>
		/// <returns>
		/// The task result containing the test results.
		/// </returns>
		public Task<Transfer.ISupportCheckResult> TestFaspUploadAsync(
			TempDirectory tempDirectory,
			string sourcePath,
			string destinationPath,
			CancellationToken token)
		{
			return Task.Run<Transfer.ISupportCheckResult>(
				async () =>
					{
						SupportCheckResult supportCheckResult = new SupportCheckResult();
						TransferPath testFilePath = new TransferPath
						{
							Direction = TransferDirection.Upload,
							SourcePath = sourcePath,
							TargetPath = destinationPath,
						};

						await PerformZeroByteTransferAsync(tempDirectory, testFilePath, supportCheckResult, considerDeleteTestfile: false, token: token)
							.ConfigureAwait(false);
						return supportCheckResult;
					},
				token);
		}

		/// <summary>
		/// Performs a FASP download test against an Aspera server.
		/// </summary>
		/// <param name="tempDirectory">The temporary directory.</param>
		/// <param name="sourcePath">The source path.</param>
		/// <param name="destinationPath">The destination path.</param>
		/// <param name="token">The token monitor for cancellation requests.</param>
		/// <returns>
		/// The task result containing the test results.
		/// </returns>
		public Task<Transfer.ISupportCheckResult> TestFaspDownloadAsync(
			TempDirectory tempDirectory,
			string sourcePath,
			string destinationPath,
			CancellationToken token)
		{
			return Task.Run<Transfer.ISupportCheckResult>(
				async () =>
				{
					SupportCheckResult supportCheckResult = new SupportCheckResult();
					TransferPath testFilePath = new TransferPath
					{
						Direction = TransferDirection.Download,
						SourcePath = sourcePath,
						TargetPath = destinationPath,
					};

					await PerformZeroByteTransferAsync(tempDirectory, testFilePath, supportCheckResult, considerDeleteTestfile: true, token: token)
						.ConfigureAwait(false);
					return supportCheckResult;
				},
				token);
		}

		private static string GetTestUploadFileName()
		{
			// The name depends only on machine and user, so repeated runs from the same account
			// target the same remote file. The download step and the local existence check rely on
			// this same name.
			return $"kCuraTestConnectionFile_{System.Environment.MachineName.ToUpperInvariant()}_{System.Environment.UserName.ToUpperInvariant()}.bin";
		}

		private static string CreateTestUploadFile(TempDirectory tempDirectory, string fileName)
		{
			string filePath = System.IO.Path.Combine(tempDirectory.Directory, fileName);
			// CreateNew throws if the file already exists, so each call needs a fresh temp
			// directory.
			using (FileStream fileStream = new FileStream(filePath, FileMode.CreateNew))
			{
				// Note: Aspera has a minimum 0-byte transfer requirement.
				fileStream.Seek(8192, SeekOrigin.Begin);
				fileStream.WriteByte(13);
				fileStream.Flush(true);
				return filePath;
			}
		}

		/// <summary>
		/// Quotes a value as one Windows command-line argument for the engine process. A run of
		/// backslashes is held back until the next character is known, because backslashes only
		/// need escaping when a double quote follows them. A null value becomes an empty quoted
		/// argument "".
		/// </summary>
		private static string QuoteArgument(string value)
		{
			StringBuilder builder = new StringBuilder("\"");
			int backslashes = 0;
			foreach (char c in value ?? string.Empty)
			{
				if (c == '\\')
				{
					backslashes++;
					continue;
				}

				if (c == '"')
				{
					// Before a literal quote each held backslash is doubled and one more escapes
					// the quote, so a"b becomes "a\"b" and a\"b becomes "a\\\"b".
					builder.Append('\\', (backslashes * 2) + 1);
				}
				else
				{
					// Backslashes not followed by a quote are taken literally, so they are written
					// unchanged.
					builder.Append('\\', backslashes);
				}

				builder.Append(c);
				backslashes = 0;
			}

			// Trailing backslashes are doubled so they cannot escape the closing quote: C:\dir\
			// becomes "C:\dir\\".
			builder.Append('\\', backslashes * 2);
			builder.Append('"');
			return builder.ToString();
		}

		private string GetRemoteTestUploadFilePath(TransferPath path)
		{
			// Uploads: source is local, so the remote path is the target directory plus the file
			// name, for example /share/test + x.bin gives /share/test/x.bin. Downloads: the source
			// is already the full remote path.
			if (path.Direction == TransferDirection.Upload)
			{
				// The test file is an upload - fetch the file name from the original source path (which is really the temp directory path).
				string fileName = this.fileSystemService.GetFileName(path.SourcePath);
				return PathHelper.CombineUnix(path.TargetPath, fileName);
			}

			// The test file was downloaded - the source path is the full Unix file path.
			return path.SourcePath;
		}

		private async Task PerformZeroByteTransferAsync(
			TempDirectory tempDirectory,
			TransferPath path,
			SupportCheckResult result,
			bool considerDeleteTestfile,
			CancellationToken token)
		{
			// A cancelled token leaves the result untouched, with no error message set.
			if (token.IsCancellationRequested)
			{
				return;
			}

			Uri host = this.GetHostName();
			string user = this.GetAccountUserName();

			LogInformation($"Preparing to to perform FASP {path.Direction} connection test. " +
				$"Host: {host}, SSH Port: {configuration.TcpPort}, UDP Port: {configuration.UdpPortStartRange}");

			StringBuilder commandLine = new StringBuilder();

			// Ports used for the transfer - specify a single port (we don't want to use a range here).
			commandLine.Append($" -P {configuration.TcpPort}");
			// Only the first port of the UDP range is used, so the test uses one fixed port.
			commandLine.Append($" -O {configuration.UdpPortStartRange}");

			// Policy used to determine how to handle lost packets and rate.
			commandLine.Append(" --policy=fair");

			// Set the remote mode switch.
			commandLine.Append(" -Q");

			// Compute per-file checksums for Server-side validation.
			commandLine.Append(" -T");

			// Set the log level.
			commandLine.Append(" -d");

			// Preserve the timestamps.
			commandLine.Append(" -p");

			// Enable quiet mode.
			commandLine.Append(" -q");

			// Specifies the maximum packet size, in bytes.
			commandLine.Append(" -Z 1350");

			// Encryption results in faster throughput.
			commandLine.Append(" -c aes256");

			// The target data rate.
			commandLine.Append($" -l {configuration.TargetDataRateMbps}");

			// Set the temp diagnostics directory.
			commandLine.Append($" -L {QuoteArgument(tempDirectory.Directory)}");

			// Upload and download transfers use different command line switches.
			switch (path.Direction)
			{
				case TransferDirection.Upload:
					// The test transfer does not write on the receiving side and does not read on
					// the sending side. A download of this kind produces a small placeholder file,
					// as the note in TestConnectivityAsync describes.
					commandLine.Append(" --no-write");
					break;

				case TransferDirection.Download:
					commandLine.Append(" --no-read");
					break;
			}

			// Specify the transfer mode.
			commandLine.Append($" --mode={(path.Direction == TransferDirection.Upload ? "send" : "recv")}");

			// Specify the remote username.
			commandLine.Append($" --user={QuoteArgument(user)}");

			// Specify the remote host.
			commandLine.Append($" --host={host}");

			// The source path is the local file system path for uploads and the remote file system path for downloads.
			commandLine.Append($" {QuoteArgument(path.SourcePath)}");

			// The target path is the remote file system path for uploads and the local file system path for downloads.
			commandLine.Append($" {QuoteArgument(path.TargetPath)}");

			AsperaRuntime runtime = new AsperaRuntime(transferLog);
			runtime.Install(this.configuration);

			// Starts at success so that the finally block below decides on the value the policy
			// returned.
			int faspExitCode = SuccessfulExitCode;
			try
			{
				// A non-zero exit code or a thrown exception triggers a retry. ExecProcess turns
				// its own failures into -1, so those are retried too. There are 2 retries with
				// waits of 2^1 = 2 and 2^2 = 4 seconds, so up to three runs and about 6 seconds of
				// waiting in addition to the process timeouts.
				AsyncPolicy<int> policy = Policy.HandleResult<int>(x => x != SuccessfulExitCode)
					.Or<Exception>()
					.WaitAndRetryAsync(
						2,
						retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
						(exception, timespan, context) =>
							{
								this.LogError($"Retry - {timespan} - Aspera diagnostic check failed.", exception.Exception);
							});

				// The synchronous ExecProcess is wrapped in a completed task so that it fits the
				// async policy. Each attempt adds its output and log lines to the same result.
				faspExitCode = await policy.ExecuteAsync(cancellationToken => Task.FromResult(this.ExecProcess(path.Direction, commandLine, runtime.Paths, tempDirectory, result)), token).ConfigureAwait(false);
			}
			finally
			{
				// Remote verification and cleanup run only when the final attempt exited with
				// zero.
				if (faspExitCode == SuccessfulExitCode)
				{
					// Step 1: Verify that the uploaded file exists.
					if (path.Direction == TransferDirection.Upload)
					{
						await this.TryVerifyUploadAsync(path, result, token).ConfigureAwait(false);
					}

					// Step 2: Delete the remote upload test file if it exists.
					// Technical note: The Kepler delete operation should be executed regardless of the upload verification to clean up (Rel-683 patch 4).
					if (considerDeleteTestfile)
					{
						await this.TryDeleteTestFile(path, result, token).ConfigureAwait(false);
					}
				}
			}
		}

		private void TestSshPort(SupportCheckResult result, CancellationToken token)
		{
			if (token.IsCancellationRequested)
			{
				return;
			}

			Uri host = this.GetHostName();
			int port = this.configuration.TcpPort;
			string user = this.GetAccountUserName();
			string password = this.GetAccountPassword();
			using (Renci.SshNet.PasswordConnectionInfo connectionInfo = new Renci.SshNet.PasswordConnectionInfo(host.ToString(), port, user, password))
			{
				// Unlike the TCP check, this timeout bounds the SSH connection and authentication.
				connectionInfo.Timeout = TimeSpan.FromSeconds(MaxTimeoutSeconds);
				this.LogInformation($"Preparing to verify the Aspera SSH port ['{port}'] on the '{host}' Aspera server...");
				using (Renci.SshNet.SshClient sshClient = new Renci.SshNet.SshClient(connectionInfo))
				{
					try
					{
						// Success needs a full authenticated login, so bad credentials fail here
						// even when the port is open.
						sshClient.Connect();
						this.LogInformation($"Successfully verified the Aspera SSH port ['{port}'] on the '{host}' Aspera server. This connection issue is likely due to improperly configured UDP ports.");
						result.IsSupported = true;
					}
					catch (Exception exception)
					{
						string errorMessage = $"Failed to verify the Aspera SSH port ['{port}'] on the '{host}' Aspera server.";
						result.IsSupported = false;
						switch (exception)
						{
							case Renci.SshNet.Common.SshAuthenticationException _:
								errorMessage = $"Failed to authenticate the Aspera SSH port ['{port}'] on the '{host}' Aspera server.";
								result.IsSupported = false;
								break;
							case SocketException socketException:
								result.IsSupported = false;
								switch (socketException.SocketErrorCode)
								{
									case SocketError.TimedOut:
										errorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionFailedInvalidPortOrHostOrServerDownMessage, host, port);
										break;
									case SocketError.ConnectionRefused:
										errorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionFailedInvalidPortOrBlockedMessage, host, port);
										break;
									default:
										errorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionFailedSshPortMessage, host, port);
										break;
								}

								break;
						}

						this.LogError(errorMessage, exception);
						result.ErrorMessage = errorMessage;
					}
				}
			}
		}

		private void TestTcpPort(SupportCheckResult result, CancellationToken token)
		{
			if (token.IsCancellationRequested)
			{
				return;
			}

			Uri host = this.GetHostName();
			int port = this.configuration.TcpPort;
			this.LogInformation($"Preparing to verify the Aspera TCP port ['{port}'] on the '{host}' Aspera server...");

			TcpClient tcpClient = new TcpClient();
			try
			{
				// ReceiveTimeout does not bound Connect, so the connect uses the operating
				// system's default timeout.
				tcpClient.Client.ReceiveTimeout = this.MaxTimeoutSeconds * 1000;
				tcpClient.Connect(host.ToString(), port);
				result.IsSupported = true;
				this.LogInformation($"Successfully verified the Aspera TCP port ['{port}'] on the '{host}' Aspera server.");
			}
			catch (Exception exception)
			{
				this.LogError($"Failed to verify the Aspera TCP port ['{port}'] on the '{host}' Aspera server.", exception);
				result.IsSupported = false;
				result.ErrorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionFailedTcpPortMessage, host, port);
			}
			finally
			{
				tcpClient.Close();
			}
		}

		private void TestUdpPort(SupportCheckResult result, CancellationToken token)
		{
			if (token.IsCancellationRequested)
			{
				return;
			}

			// Reads the host directly, so a null host fails inside the try block instead of
			// through GetHostName.
			Uri host = this.asperaCredential.Host;
			int port = this.configuration.UdpPortStartRange;
			this.LogInformation($"Preparing to verify the Aspera UDP port ['{port}'] on the '{host}' Aspera server...");

			UdpClient udpClient = new UdpClient();
			try
			{
				// Technical note: The remote port received back may be different than what we initially attempted to connect to - and that's just fine.
				udpClient.Client.ReceiveTimeout = this.MaxTimeoutSeconds * 1000;
				// Connect on a UDP socket only sets the default remote endpoint and sends no
				// packet. It fails mainly when the host cannot be resolved, not when the port is
				// blocked.
				udpClient.Connect(host.ToString(), port);
				this.LogInformation($"Successfully verified the Aspera UDP port ['{port}'] on the '{host}' Aspera server.");
			}
			catch (Exception exception)
			{
				result.IsSupported = false;
				result.ErrorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionFailedUdpPortMessage, this.GetHostName(), this.GetUdpPortRangeString());
				this.LogError($"Failed to verify the Aspera UDP port ['{port}'] on the '{host}' Aspera server.", exception);
			}
			finally
			{
				udpClient.Close();
			}
		}

		/// <summary>
		/// LegacyPortCheck chooses a full SSH login over a plain TCP connect for the TCP port. Both
		/// paths then check UDP.
		/// </summary>
		private void TestPorts(SupportCheckResult result, CancellationToken token)
		{
			if (configuration.LegacyPortCheck)
			{
				this.TestPortsLegacy(result, token);
				return;
			}

			this.TestPortsNew(result, token);
		}

		/// <summary>
		/// Stops at the first failure so that the error message describes the first port that
		/// failed.
		/// </summary>
		private void TestPortsNew(SupportCheckResult result, CancellationToken token)
		{
			this.TestTcpPort(result, token);
			if (!result.IsSupported || token.IsCancellationRequested)
			{
				return;
			}

			this.TestUdpPort(result, token);
			if (!result.IsSupported || token.IsCancellationRequested)
			{
				return;
			}

			// Reached only if both checks passed. TestUdpPort itself never sets IsSupported to
			// true.
			result.IsSupported = true;
		}

		private void TestPortsLegacy(SupportCheckResult result, CancellationToken token)
		{
			this.TestSshPort(result, token);
			if (!result.IsSupported || token.IsCancellationRequested)
			{
				return;
			}

			this.TestUdpPort(result, token);
			if (!result.IsSupported || token.IsCancellationRequested)
			{
				return;
			}

			result.IsSupported = true;
		}

		private int ExecProcess(TransferDirection direction, StringBuilder commandLine, AsperaRuntimePaths paths, TempDirectory tempDirectory, SupportCheckResult result)
		{
			System.Diagnostics.DataReceivedEventHandler outputReceivedEventHandler = (sender, args) =>
			{
				if (!string.IsNullOrEmpty(args.Data))
				{
					result.AddStandardOutput(args.Data);
				}
			};

			System.Diagnostics.DataReceivedEventHandler errorReceivedEventHandler = (sender, args) =>
			{
				if (!string.IsNullOrEmpty(args.Data))
				{
					result.AddStandardError(args.Data);
				}
			};

			using (Process process = new Process())
			{
				try
				{
					string password = this.GetAccountPassword();
					ProcessStartInfo processStartInfo = new ProcessStartInfo();
					// Credentials and the cookie reach the engine through environment variables
					// rather than on the command line.
					processStartInfo.EnvironmentVariables["ASPERA_SCP_PASS"] = password;
					processStartInfo.EnvironmentVariables["ASPERA_SCP_COOKIE"] = AsperaFaspService.EncodeCookieString("transfer-api-connection-check", Guid.NewGuid());
					processStartInfo.FileName = paths.AsperaEngineFile;
					processStartInfo.Arguments = commandLine.ToString();
					processStartInfo.CreateNoWindow = true;
					processStartInfo.WindowStyle = ProcessWindowStyle.Hidden;
					processStartInfo.RedirectStandardError = true;
					processStartInfo.RedirectStandardOutput = true;
					// UseShellExecute must be false for stream redirection and for the
					// EnvironmentVariables to apply.
					processStartInfo.UseShellExecute = false;
					processStartInfo.WorkingDirectory = paths.BinDirectory;
					process.StartInfo = processStartInfo;
					process.EnableRaisingEvents = true;
					process.OutputDataReceived += outputReceivedEventHandler;
					process.ErrorDataReceived += errorReceivedEventHandler;
					this.LogInformation($"Preparing to start FASP ASCP {direction} test connection process...");
					process.Start();
					// Asynchronous reading of both streams keeps the child from blocking on a full
					// pipe buffer while WaitForExit runs.
					process.BeginOutputReadLine();
					process.BeginErrorReadLine();

					int exitCode = 0;
					try
					{
						// MaxTimeoutSeconds is converted to milliseconds, so the default of 120
						// waits 120000 ms. A value above int.MaxValue / 1000 overflows.
						process.WaitForExit(MaxTimeoutSeconds * 1000);
						if (!process.HasExited)
						{
							// A process that is still running after the wait is killed. It has no
							// exit code until it stops, and reading ExitCode then throws.
							process.Kill();
						}

						exitCode = process.ExitCode;
					}
					catch (Exception ex)
					{
						// If reading the exit code throws, exitCode is still 0 in this message.
						// The rethrow as InvalidOperationException routes it to the
						// environment-error handler below.
						this.LogError($"The FASP ASCP {direction} test connection failed to start or terminate. Exit code: {exitCode}", ex);
						throw new InvalidOperationException(AsperaStrings.AsperaTestConnectionProcessExceptionMessage, ex);
					}

					if (exitCode == 0)
					{
						this.LogInformation($"The FASP ASCP {direction} test connection completed and is successful. Exit code: {exitCode}");
					}
					else
					{
						this.LogError($"The FASP ASCP {direction} test connection completed but failed. Exit code: {exitCode}");
					}

					// Note: Manual inspection of the log file may be required since the stdout and stderror streams can mask all of the problems that have occurred.
					string logPath = System.IO.Path.Combine(tempDirectory.Directory, AsperaLogFileName);
					// The engine writes this log into the directory given with -L. A missing log
					// is treated as an environment error, which makes the attempt return -1 and so
					// be retried.
					if (!System.IO.File.Exists(logPath))
					{
						throw new InvalidOperationException(string.Format(
							CultureInfo.InvariantCulture,
							AsperaStrings.AsperaTestConnectionLogFileNotFoundExceptionMessage,
							logPath));
					}

					// Note: The Aspera log will log everything captured within the stdout and stderror streams.
					this.LogInformation($"Preparing to retrieve the Aspera diagnostic logs from the '{logPath}' file...");
					string[] logFileLines = System.IO.File.ReadAllLines(logPath);
					this.LogInformation($"Successfully retrieved {logFileLines.Length} lines(s) of text from the Aspera diagnostic logs.");
					string[] allLogLines = File.ReadAllLines(logPath);
					foreach (string line in allLogLines)
					{
						result.AddLogFileLine(line);
					}

					// This overwrites any message from an earlier attempt, so the result reflects
					// the last attempt.
					if (exitCode == 0)
					{
						result.ErrorMessage = string.Empty;
						result.IsSupported = true;
					}
					else
					{
						result.ErrorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionFaspFailedMessage, this.GetHostName(), this.configuration.TcpPort, this.GetUdpPortRangeString());
						result.IsSupported = false;
					}

					return exitCode;
				}
				catch (InvalidOperationException exception)
				{
					this.LogError($"Failed to perform the Aspera {direction} test connection due to a client environment error.", exception);
					result.ErrorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionEnvironmentExceptionMessage, this.GetHostName());
					result.IsSupported = false;
					return -1;
				}
				catch (Exception exception)
				{
					this.LogError($"Failed to perform the Aspera {direction} test connection.", exception);
					result.ErrorMessage = string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaTestConnectionExceptionMessage, this.GetHostName());
					result.IsSupported = false;
					return -1;
				}
				finally
				{
					// The handlers are detached so that late stream events cannot add lines to the
					// result after this method has returned.
					process.OutputDataReceived -= outputReceivedEventHandler;
					process.ErrorDataReceived -= errorReceivedEventHandler;
				}
			}
		}

		private string GetUdpPortRangeString()
		{
			// Invariant formatting keeps the range free of digit grouping, for example start 33001
			// and end 33010 gives "33001-33010".
			return string.Format(CultureInfo.InvariantCulture, "{0}-{1}", this.configuration.UdpPortStartRange, this.configuration.UdpPortEndRange);
		}

		private void LogError(string message, Exception exception = null)
		{
			this.transferLog.LogError(exception, "Aspera Test Connection - {Message}", message);
		}

		private void LogInformation(string message)
		{
			this.transferLog.LogInformation("Aspera Test Connection - {Message}", message);
		}

		private string GetAccountUserName()
		{
			// An empty or null user name throws an InvalidOperationException, which ExecProcess
			// reports as a client environment error.
			string user = this.asperaCredential.AccountUserName.UnprotectData();
			if (!string.IsNullOrEmpty(user))
			{
				return user;
			}

			throw new InvalidOperationException(AsperaStrings.AsperaTestConnectionUserNameExceptionMessage);
		}

		private string GetAccountPassword()
		{
			string password = this.asperaCredential.AccountPassword.UnprotectData();
			if (!string.IsNullOrEmpty(password))
			{
				return password;
			}

			throw new InvalidOperationException(AsperaStrings.AsperaTestConnectionPasswordExceptionMessage);
		}

		private Uri GetHostName()
		{
			Uri host = this.asperaCredential.Host;
			if (host != null)
			{
				return host;
			}

			// A missing host throws an InvalidOperationException, and callers inside ExecProcess
			// report it as an environment error.
			throw new InvalidOperationException(AsperaStrings.AsperaTestConnectionHostExceptionMessage);
		}

		private async Task TryVerifyUploadAsync(
			TransferPath testFilePath,
			SupportCheckResult result,
			CancellationToken token)
		{
			// UploadValidation turns this whole check off. Any exception below is turned into a
			// file-not-found error rather than being thrown.
			if (!this.diagnosticContext.Configuration.UploadValidation)
			{
				return;
			}

			try
			{
				// Note: the ResourceFileServer.DocRoot exists but we need to provide the full Unix path here.
				string unixTargetPath = this.GetRemoteTestUploadFilePath(testFilePath);

				// GetFileShare reports failure by setting ErrorMessage and returning null, so the
				// message must be checked before the share is used.
				RelativityFileShareBase fileShare = await this.GetFileShare(result, token).ConfigureAwait(false);
				if (!string.IsNullOrEmpty(result.ErrorMessage))
				{
					// Note: GetFileShare already has error state logged.
					return;
				}

				FileShareService fileShareService = this.CreateFileShareService(fileShare, result);
				if (!string.IsNullOrEmpty(result.ErrorMessage))
				{
					// Note: CreateFileShareService already has error state logged.
					return;
				}

				// Technical note: Do not validate that the destination exists since an Aspera diagnostic user may not have permissions.
				// For example, if the "*" root path is configured for the file share, the user cannot request the directory's existence:
				// ERROR (2018-06-14T19:50:49.033Z/30032) kCura.ES.FileshareHandler @ ConcreteFileShareApi.cs:220 (private Boolean Exists(Stream s3SourceStream = null, Int64 sourceFileLength = 0, String s3SourceBucket = null, String s3SourceFilePath = null, String s3TargetBucket = null, String s3TargetFilePath = null, String s3TempPath = null, Nullable`1 s3Application = null, Nullable`1 artiafctId = null))
				// 		Failed to find a file to upload.
				// 		Path:/
				string fileName = fileSystemService.GetFileName(testFilePath.SourcePath);

				// The existence check goes through the file share service using the full Unix
				// path, without checking the parent directory first.
				bool fileExists = await fileShareService.ItemExistsAsync(unixTargetPath, token).ConfigureAwait(false);
				if (fileExists)
				{
					// Success - Kepler is able to resolve the ArtifactId down to a specific Unix file share path and the test file exists.
					this.LogInformation("The fileshare service file exists check operation is successful.");
				}
				else
				{
					this.LogError("The fileshare service file exists check operation failed without an error. " +
						$"Path={unixTargetPath}, DocRoot={fileShare.DocRoot}");
					result.IsSupported = false;
					result.ErrorMessage = string.Format(
						CultureInfo.CurrentCulture,
						AsperaStrings.AsperaTestConnectionKeplerFileNotFoundExceptionMessage,
						unixTargetPath,
						fileShare.Name);
				}

				// An optional second check through the local file system API, which uses the
				// target path combined with the file name.
				if (this.diagnosticContext.Configuration.DirectFileExistCheck)
				{
					bool directFileExists = fileSystemService.FileExists(fileSystemService.Combine(testFilePath.TargetPath, fileName));
					if (directFileExists)
					{
						this.LogInformation("The file system service API exists check operation is successful.");
					}
					else
					{
						this.LogError("The file system service API exists check operation failed without an error. " +
									  $"Path={unixTargetPath}, DocRoot={fileShare.DocRoot}");
						result.IsSupported = false;
						result.ErrorMessage = string.Format(
							CultureInfo.CurrentCulture,
							AsperaStrings.AsperaTestConnectionKeplerFileNotFoundExceptionMessage,
							unixTargetPath,
							fileShare.Name);
					}
				}
			}
			catch (Exception exception)
			{
				this.LogError("The fileshare service file exists check operation experienced an unexpected error.", exception);
				result.IsSupported = false;
				result.ErrorMessage = string.Format(
					CultureInfo.CurrentCulture,
					AsperaStrings.AsperaTestConnectionKeplerFileNotFoundExceptionMessage,
					this.asperaCredential.Host,
					exception.Message);
			}
		}

		private async Task TryDeleteTestFile(TransferPath testFilePath, SupportCheckResult result, CancellationToken token)
		{
			// DeleteUploadTestFiles turns cleanup off, and the remote test file then remains.
			// Errors here mark the whole result unsupported.
			if (!this.diagnosticContext.Configuration.DeleteUploadTestFiles)
			{
				return;
			}

			try
			{
				RelativityFileShareBase fileShare = await this.GetFileShare(result, token).ConfigureAwait(false);
				if (!string.IsNullOrEmpty(result.ErrorMessage))
				{
					// Note: GetFileShare already has error state logged.
					return;
				}

				FileShareService fileShareService = this.CreateFileShareService(fileShare, result);
				if (fileShareService == null)
				{
					// Note: CreateFileShareService already has error state logged.
					return;
				}

				// Note: the ResourceFileServer.DocRoot exists but we need to provide the full Unix path here.
				string unixTargetPath = this.GetRemoteTestUploadFilePath(testFilePath);
				await fileShareService.DeleteFilesAsync(new[] { unixTargetPath }, token).ConfigureAwait(false);
				this.LogInformation("The fileshare service request delete test file operation is successful.");
			}
			catch (Exception exception)
			{
				this.LogError("The fileshare service request delete test file operation experienced an unexpected error.", exception);
				result.IsSupported = false;
				result.ErrorMessage = string.Format(
					CultureInfo.CurrentCulture,
					AsperaStrings.AsperaTestConnectionDeleteFileKeplerFailedExceptionMessage,
					this.asperaCredential.Host,
					exception.Message);
			}
		}

		private FileShareService CreateFileShareService(
			RelativityFileShareBase fileShare,
			SupportCheckResult result)
		{
			return new FileShareService(
				this.relativityConnectionInfo,
				this.configuration,
				fileShare.ArtifactId,
				this.transferLog,
				true);
		}

		private async Task<RelativityFileShareBase> GetFileShare(
			SupportCheckResult result,
			CancellationToken token)
		{
			FileStorageSearch search = new FileStorageSearch(this.relativityConnectionInfo, this.configuration, this.transferLog);
			FileStorageSearchContext context = FileStorageSearchContext.Empty;
			if (this.relativityConnectionInfo.WorkspaceId > 0)
			{
				context.WorkspaceId = this.relativityConnectionInfo.WorkspaceId;
			}

			// A configured target file share takes precedence, so no search is run.
			if (this.configuration.TargetFileShare != null)
			{
				return this.configuration.TargetFileShare;
			}

			FileStorageSearchResults results = await search.SearchAsync(context, token).ConfigureAwait(false);
			// Falls back from the regular file share to the bulk load share that matches the
			// credential.
			RelativityFileShareBase fileShare = results.GetRelativityFileShare(this.asperaCredential);
			if (fileShare == null)
			{
				fileShare = results.GetRelativityBulkLoadFileShare(this.asperaCredential);
			}

			if (fileShare != null)
			{
				// Success - Kepler is able to resolve the ArtifactId down to a specific Unix file share path.
				return fileShare;
			}

			// Invalid shares are listed in the error message so that a share that matched but
			// failed validation can be told apart from no match at all.
			if (results.InvalidFileShares.Count > 0 || results.InvalidBulkLoadFileShare.Count > 0)
			{
				string invalidFileSharesNames = string.Join(
					@",",
					results.InvalidFileShares.Select(x => x.Name).Concat(results.InvalidBulkLoadFileShare.Select(x => x.Name)));
				this.LogError($"Failed to retrieve the file share associated with the '{this.asperaCredential.Host}' and '{this.asperaCredential.AccountUserName.UnprotectData()}' credential account. Invalid file shares: {invalidFileSharesNames}");
				result.IsSupported = false;
				result.ErrorMessage = string.Format(
					CultureInfo.CurrentCulture,
					AsperaStrings.AsperaTestConnectionFileShareNotFoundAndInvalidFileSharesExceptionMessage,
					this.asperaCredential.Host,
					invalidFileSharesNames);
			}
			else
			{
				this.LogError($"Failed to retrieve the file share associated with the '{this.asperaCredential.Host}' and '{this.asperaCredential.AccountUserName.UnprotectData()}' credential account.");
				result.IsSupported = false;
				result.ErrorMessage = string.Format(
					CultureInfo.CurrentCulture,
					AsperaStrings.AsperaTestConnectionFileShareNotFoundExceptionMessage,
					this.asperaCredential.Host);
			}

			// Null always comes with IsSupported set to false and ErrorMessage set.
			return null;
		}
	}
}
