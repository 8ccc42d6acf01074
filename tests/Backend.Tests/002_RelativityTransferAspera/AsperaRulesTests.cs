/*
 * These tests pin the Aspera rules job X8 relies on. They check AsperaErrorHelper's issue
 * attributes, messages and fatal checks, and how AsperaSessionStatistics takes engine figures.
 * They check the range check on DatagramSize and the XferParams that AsperaFaspService builds from
 * the configuration. They also check extension-based path validation and the aspera.conf file that
 * AsperaConfBuilder writes. RecordingProxy captures the JobOrder passed to StartTransfer, so the
 * parameters can be read without running the engine, and NoListener supplies a listener that does
 * nothing.
 */
namespace Backend.Tests.RelativityTransferAspera
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using Aspera.Transfer;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.Aspera;
	using Xunit;

	/// <summary>
	/// The rules job X8 rests on: engine error codes to issues and messages, the session statistics, the
	/// configuration's parsing and defaults (and the FASP parameters built from it), the aspera.conf builder.
	/// </summary>
	public class AsperaRulesTests
	{
		/// <summary>
		/// PermissionErrorsRetry decides whether "Access denied" also carries Permanent. Disk-space
		/// text gives StorageOutOfSpace|Permanent even with retry on, and a null description acts
		/// like "Access denied".
		/// </summary>
		[Theory]
		[InlineData(AsperaErrorCodes.ConnectionTimeoutError, "", false, IssueAttributes.Timeout | IssueAttributes.Retry)]
		[InlineData(AsperaErrorCodes.NoSuchFileError, "", false, IssueAttributes.FileNotFound | IssueAttributes.Retry)]
		[InlineData(AsperaErrorCodes.NoPermissionsError, "There is not enough space on the disk.", true, IssueAttributes.StorageOutOfSpace | IssueAttributes.Permanent)]
		[InlineData(AsperaErrorCodes.NoPermissionsError, "Access denied", false, IssueAttributes.ReadWritePermissions | IssueAttributes.Permanent)]
		[InlineData(AsperaErrorCodes.NoPermissionsError, "Access denied", true, IssueAttributes.ReadWritePermissions)]
		[InlineData(AsperaErrorCodes.NoPermissionsError, null, false, IssueAttributes.ReadWritePermissions | IssueAttributes.Permanent)]
		[InlineData(AsperaErrorCodes.LicenseRateExceededError, "", false, IssueAttributes.Licensing)]
		[InlineData(AsperaErrorCodes.GenericAscpError, "", false, IssueAttributes.None)]
		public void ErrorCodesMapToIssueAttributes(int code, string description, bool permissionRetry, IssueAttributes expected)
		{
			var configuration = new AsperaClientConfiguration { PermissionErrorsRetry = permissionRetry };
			Assert.Equal(expected, AsperaErrorHelper.GetIssueAttributes(code, description, configuration));
		}

		[Fact]
		public void ErrorMessagesShowOnlyTheVisibleCodesAndTheFatalOnes()
		{
			// The display message is the code's message, then " Details: ", then the engine's
			// description.
			Assert.Equal("No such file or directory. Details: gone", AsperaErrorHelper.GetDisplayErrorMessage(new SessionStats { ErrorCode = AsperaErrorCodes.NoSuchFileError, ErrorDescription = "gone" }));
			// A code without a message of its own falls back to DefaultErrorMessage.
			Assert.Equal(AsperaErrorHelper.DefaultErrorMessage, AsperaErrorHelper.GetErrorMessage(AsperaErrorCodes.GenericAscpError, null));
			// NoPermissionsError with the out-of-disk-space description is expected to read like
			// NoSpaceLeftError.
			Assert.Equal(AsperaErrorHelper.GetErrorMessage(AsperaErrorCodes.NoSpaceLeftError, null), AsperaErrorHelper.GetErrorMessage(AsperaErrorCodes.NoPermissionsError, "There is not enough space on the disk."));
			// AuthenticationError counts as fatal but AuthorizationError does not, and a
			// FaspManagerException saying the transfer already completed is fatal too.
			Assert.True(AsperaErrorStatistics.IsFatal(new SessionStats { ErrorCode = AsperaErrorCodes.AuthenticationError }));
			Assert.False(AsperaErrorStatistics.IsFatal(new SessionStats { ErrorCode = AsperaErrorCodes.AuthorizationError }));
			Assert.True(AsperaErrorHelper.IsFatalFaspException(new FaspManagerException("Transfer already completed.")));
		}

		[Fact]
		public void SessionStatisticsTakeTheEngineFiguresAndKeepTheFirstError()
		{
			var statistics = new AsperaSessionStatistics();
			// Clear runs first so the figures start from a known state.
			statistics.Clear();
			statistics.TotalRequestFiles = 3;
			// With pre-calculation not enabled, the engine's PreCalcTotalFiles 9 leaves the
			// caller's 3 in place, while PreCalcTotalBytes 900 is taken. ElapsedUSec 2,500,000 µs
			// gives 2.5 seconds.
			statistics.Update(TransferEvent.File, new SessionStats { PreCalcTotalFiles = 9, PreCalcTotalBytes = 900, TotalWrittenBytes = 300, FilesComplete = 1, ElapsedUSec = 2500000 });
			Assert.Equal(3, statistics.TotalRequestFiles);
			Assert.Equal(900, statistics.TotalRequestBytes);
			Assert.Equal(300, statistics.TotalTransferredBytes);
			Assert.Equal(2.5, statistics.TotalTransferTimeSeconds);
			Assert.False(statistics.SessionError);

			// After two error events the fatal count is 1 and the message is the first event's
			// (LicenseExpiredError), not LicenseNotFoundError's.
			statistics.Update(TransferEvent.Error, new SessionStats { State = SessionState.Error, ErrorCode = AsperaErrorCodes.LicenseExpiredError, FilesFailed = 2 });
			statistics.Update(TransferEvent.Error, new SessionStats { State = SessionState.Error, ErrorCode = AsperaErrorCodes.LicenseNotFoundError });
			Assert.True(statistics.SessionError);
			Assert.Equal(1, statistics.TotalFatalErrors);
			Assert.Equal(AsperaErrorHelper.GetErrorMessage(AsperaErrorCodes.LicenseExpiredError, null), statistics.SessionErrorMesage);

			// Once pre-calculation is enabled, a Start event does not mark it complete. A File
			// event carrying PreCalcTotalFiles 4 does, and then replaces TotalRequestFiles with 4,
			// unlike the 9 above.
			var precalc = new AsperaSessionStatistics();
			precalc.Clear();
			precalc.PreCalcJobEnabled = true;
			precalc.PreCalcCompleted = false;
			precalc.Update(TransferEvent.Start, new SessionStats());
			Assert.False(precalc.PreCalcCompleted);
			precalc.Update(TransferEvent.File, new SessionStats { PreCalcTotalFiles = 4 });
			Assert.True(precalc.PreCalcCompleted);
			Assert.Equal(4, precalc.TotalRequestFiles);
		}

		[Fact]
		public void ADatagramSizeOutsideFaspsRangeIsRefused()
		{
			Assert.Throws<ArgumentOutOfRangeException>(() => new AsperaClientConfiguration().DatagramSize = 295);
		}

		[Fact]
		public void TheFaspParametersComeFromTheConfiguration()
		{
			// The credential's "url" becomes the destination host and TargetDataRateMbps 50
			// becomes 50,000 kbps. The unknown policy name "no-such-policy" is expected to end up
			// as Policy.Fixed.
			var configuration = new AsperaClientConfiguration
			{
				Credential = new Credential(1, "Manual", "Aspera", new Dictionary<string, string> { { "url", "file:///srv/aspera" }, { "accountName", "aspera" }, { "accountPassword", "secret" } }),
				TargetDataRateMbps = 50,
				SecurityToken = "abc",
				Policy = "no-such-policy",
			};
			var proxy = new RecordingProxy();
			var service = new AsperaFaspService(new ListLog(), configuration, proxy, ServiceObjectLocator.GetService<IFileSystemService>());
			var request = TransferRequest.ForUploadJob("/upload");
			request.Name = "Job1";

			// CreateAsperaJob hands its JobOrder to the proxy's StartTransfer, which is where
			// Order gets set.
			service.CreateAsperaJob(request, new NoListener());
			XferParams parameters = proxy.Order.Parameters;
			Assert.Equal(Cipher.AES_256, parameters.cipher);
			Assert.Equal(Policy.Fixed, parameters.policy);
			Assert.Equal(OverwritePolicy.ALWAYS, parameters.overwritePolicy);
			Assert.Equal(50000, parameters.targetRateKbps);
			Assert.Equal("Basic YWJj", parameters.token);
			// The cookie joins "aspera.scp", the request's ClientRequestId, its Name, "job_id" and
			// its JobId with colons.
			Assert.Equal($"aspera.scp:{request.ClientRequestId}:Job1:job_id:{request.JobId}", parameters.cookie);
			Assert.Equal("file:///srv/aspera", ((RemoteFileLocation)proxy.Order.Destination).Host);
			Assert.Equal(Path.Combine(Path.GetTempPath(), "Relativity-Transfer", "Aspera-Transfers"), parameters.localLogDir);
		}

		[Fact]
		public void PathValidationRefusesTheEnginesWorkingFiles()
		{
			IPathValidationProvider provider = new AsperaPathValidationFactory(new ListLog(), new ClientConfiguration()).CreatePathValidationProvider();
			// ".ASPX" in capitals is refused like ".partial", so the extension check ignores case,
			// while ".pdf" passes.
			Assert.Equal(PathValidationStatus.WrongFileType, provider.Validate(new TransferPath("/data/report.pdf.partial") { TargetPath = "/upload" }).Status);
			Assert.Equal(PathValidationStatus.WrongFileType, provider.Validate(new TransferPath("/data/report.ASPX") { TargetPath = "/upload" }).Status);
			Assert.True(provider.Validate(new TransferPath("/data/report.pdf") { TargetPath = "/upload" }).IsOk);
		}

		[Fact]
		public void ConfBuilderWritesTheThreadCountsAndTheResumeSuffix()
		{
			string root = Path.Combine(Path.GetTempPath(), "aspera-conf-" + Guid.NewGuid().ToString("N"));
			try
			{
				// The builder writes etc/aspera.conf under the given root, the same file
				// AsperaConfigFile names.
				var paths = new AsperaRuntimePaths(root, "ascp");
				var configuration = new AsperaClientConfiguration { MetaThreadCount = 2, WriteThreadCount = 3, ScanThreadCount = 4, ReadThreadCount = 5, ResumeSuffix = ".res" };
				new AsperaConfBuilder(paths).Build(configuration);
				string conf = File.ReadAllText(Path.Combine(root, "etc", "aspera.conf"));
				Assert.StartsWith("<?xml version='1.0' encoding='UTF-8'?>", conf);
				// The exact layout is checked, with the thread counts in meta, write, scan, read
				// order followed by resume_suffix, each on its own CRLF line with 12 spaces of
				// indent.
				Assert.Contains("<meta_threads>2</meta_threads>\r\n            <write_threads>3</write_threads>\r\n            <scan_threads>4</scan_threads>\r\n            <read_threads>5</read_threads>\r\n            <resume_suffix>.res</resume_suffix>", conf);
				Assert.Equal(Path.Combine(root, "etc", "aspera.conf"), paths.AsperaConfigFile);

				// Building again overwrites the file, so the new read thread count 8 replaces 5.
				configuration.ReadThreadCount = 8;
				new AsperaConfBuilder(paths).Build(configuration);
				Assert.Contains("<read_threads>8</read_threads>", File.ReadAllText(paths.AsperaConfigFile));
			}
			finally
			{
				Directory.Delete(root, true);
			}
		}

		/// <summary>
		/// Its event handler does nothing; CreateAsperaJob only needs a listener to pass on.
		/// </summary>
		private sealed class NoListener : FileTransferListener
		{
			public void fileSessionEvent(TransferEvent transferEvent, SessionStats sessionStats, FileStats fileStats)
			{
			}
		}

		/// <summary>
		/// StartTransfer keeps the order and returns a fresh session id; every other member does
		/// nothing or returns an empty list or null.
		/// </summary>
		private sealed class RecordingProxy : IAsperaFaspProxy
		{
			public JobOrder Order { get; private set; }

			public Guid StartTransfer(JobOrder order, Guid jobId, int transferRetryCount, FileTransferListener listener)
			{
				this.Order = order;
				return Guid.NewGuid();
			}

			public void SetupRuntime() { }
			public void AddJobListener(Guid sessionId, FileTransferListener listener) { }
			public void AddPersistentPath(Guid sessionId, TransferPath path) { }
			public void CancelTransfer(Guid sessionId, bool persistentSession) { }
			public void DebugEnabled(bool value) { }
			public IEnumerable<Guid> GetSessionIds() => new Guid[0];
			public SessionStats GetSessionStatistics(Guid sessionId) => null;
			public void LockPersistentSession(Guid sessionId) { }
			public void RemoveJobListener(Guid sessionId, FileTransferListener listener) { }
			public void RemoveSession(Guid sessionId) { }
			public void SetRate(Guid sessionId, int targetRateKbps, int minRateKbps, Policy policy) { }
			public void Dispose() { }
		}
	}
}
