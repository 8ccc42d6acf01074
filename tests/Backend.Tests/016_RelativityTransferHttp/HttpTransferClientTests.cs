/*
 * Tests the HTTP transfer client, created through the transfer host, against a local server
 * started by StandInFixture over a temporary data folder whose "fileshare" subfolder receives
 * uploads. The constructor starts that server with one user, one file share resource server and
 * one workspace, and Dispose stops it before deleting the tree. Run drives a whole upload or
 * download job. CreateService builds a FileTransferService and replaces its private fileIoService
 * by reflection with RecordingFileIo, so the chunking rules can be checked without a network. The
 * Collection attribute keeps these tests from running in parallel with the other plug-in search
 * tests.
 */
namespace Backend.Tests.RelativityTransferHttp
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Net;
	using System.Reflection;
	using System.Threading;
	using System.Threading.Tasks;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.Http;
	using ServerStandIn;
	using Xunit;

	/// <summary>
	/// The HTTP client (part 016), made by the transfer host, against the server's stand-in: jobs X6 and X7,
	/// then the rules of its file transfer service.
	/// </summary>
	[Collection(Backend.Tests.RelativityTransferClient.PluginSearchCollection.Name)]
	public class HttpTransferClientTests : IDisposable
	{
		/// <summary>
		/// Must equal the "Case Artifact ID" in the server's JSON below.
		/// </summary>
		private const int WorkspaceId = 1017000;
		private readonly string root = Path.Combine(Path.GetTempPath(), "http-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;

		public HttpTransferClientTests()
		{
			// Created before the server starts, so uploads and the connection check have a folder
			// to write into. The JSON's UNCPath "fileshare" is that folder, relative to "data".
			Directory.CreateDirectory(Path.Combine(this.root, "data", "fileshare"));
			this.server = StandInFixture.Start(Path.Combine(this.root, "data"), @"{
  ""Users"": [ { ""UserName"": ""jsmith"", ""Password"": ""Secret1234"" } ],
  ""ResourceServers"": [ { ""ArtifactID"": 1014887, ""Name"": ""\\\\files\\share"", ""ServerType"": { ""Name"": ""Fileshare"" }, ""UNCPath"": ""fileshare"" } ],
  ""Workspaces"": [ { ""Case Artifact ID"": 1017000, ""Name"": ""Demo"", ""Default File Location"": ""\\\\files\\share"", ""FileShareResourceServers"": [ 1014887 ], ""SqlResourceServers"": [] } ]
}");
		}

		/// <summary>
		/// Upload targets and the assertions both resolve files here, flat, by their Guid target
		/// names.
		/// </summary>
		private string FileShare => Path.Combine(this.root, "data", "fileshare");

		public void Dispose()
		{
			// Stops the server before its data folder is deleted.
			StandInFixture.Stop(this.server);
			Directory.Delete(this.root, true);
		}

		[Theory]
		[InlineData(false)]
		[InlineData(true)]
		public void X6_UploadsAFolderInChunksAndDownloadsItBack(bool legacyWebApi)
		{
			// Sizes total 3510 bytes. With Run's chunk size of 1000, "chunk.bin" fills exactly one
			// chunk, and the 2500-byte file needs three chunks (1000, 1000, 500).
			var sizes = new Dictionary<string, int> { ["empty.bin"] = 0, ["small.bin"] = 10, ["chunk.bin"] = 1000, [Path.Combine("sub", "large.bin")] = 2500 };
			// The fixed seed makes the file contents the same on every run.
			var random = new Random(17);
			foreach (var file in sizes)
			{
				var bytes = new byte[file.Value];
				random.NextBytes(bytes);
				Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(this.root, "src", file.Key)));
				File.WriteAllBytes(Path.Combine(this.root, "src", file.Key), bytes);
			}

			var names = new Dictionary<string, string>();
			ITransferResult uploaded = this.Run(true, "Secret1234", legacyWebApi, sizes.Keys.Select(file =>
			{
				// Each upload gets a fresh Guid as its target name, recorded so the download can
				// ask for it and the share can be checked.
				names[file] = Guid.NewGuid().ToString();
				return new TransferPath(Path.Combine(this.root, "src", file)) { TargetFileName = names[file] };
			}));
			ITransferResult downloaded = this.Run(false, "Secret1234", legacyWebApi, sizes.Keys.Select(file =>
			{
				// The download's source is the Guid, carried as RemoteGuid. The target is the bare
				// file name, so "sub/large.bin" comes back as back/large.bin.
				var path = new TransferPath(names[file]) { TargetFileName = Path.GetFileName(file) };
				path.AddData(HttpTransferPathData.HttpTransferPathDataKey, new HttpTransferPathData { ArtifactId = -1, RemoteGuid = names[file] });
				return path;
			}));

			// Four files and 3510 bytes must move in each direction.
			Assert.Equal((TransferStatus.Successful, 4, 3510L), (uploaded.Status, uploaded.TotalTransferredFiles, uploaded.TotalTransferredBytes));
			Assert.Equal((TransferStatus.Successful, 4, 3510L), (downloaded.Status, downloaded.TotalTransferredFiles, downloaded.TotalTransferredBytes));
			foreach (string file in sizes.Keys)
			{
				byte[] source = File.ReadAllBytes(Path.Combine(this.root, "src", file));
				Assert.Equal(source, File.ReadAllBytes(Path.Combine(this.FileShare, names[file])));
				Assert.Equal(source, File.ReadAllBytes(Path.Combine(this.root, "back", Path.GetFileName(file))));
			}
		}

		[Fact]
		public void X6_AMissingSourceIsRefusedOrNotFoundAndBadCredentialsFailTheJob()
		{
			// A missing local source is rejected by AddPath with ParamName "path", before any
			// transfer. A wrong password surfaces through .Result as an AggregateException
			// carrying the 401.
			ArgumentException refused = Assert.Throws<ArgumentException>(() => this.Run(true, "Secret1234", false, new[] { new TransferPath(Path.Combine(this.root, "missing.bin")) }));
			var unknown = new TransferPath(Guid.NewGuid().ToString());
			unknown.AddData(HttpTransferPathData.HttpTransferPathDataKey, new HttpTransferPathData { ArtifactId = -1, RemoteGuid = unknown.SourcePath });
			ITransferResult notFound = this.Run(false, "Secret1234", false, new[] { unknown });
			AggregateException denied = Assert.Throws<AggregateException>(() => this.Run(true, "wrong", false, new TransferPath[0]));

			Assert.Equal("path", refused.ParamName);
			Assert.Equal((TransferStatus.Failed, 1), (notFound.Status, notFound.TotalFilesNotFound));
			Assert.Contains("401", denied.InnerException.Message);
			Assert.Empty(Directory.GetFiles(this.FileShare));
		}

		[Fact]
		public void X6_DownloadReportsTheFilesProgressAgainstItsLength()
		{
			string name = Guid.NewGuid().ToString();
			// The file is placed straight into the share, as if it had been uploaded earlier.
			File.WriteAllBytes(Path.Combine(this.FileShare, name), new byte[2500]);
			var path = new TransferPath(name) { TargetFileName = "a.bin" };
			path.AddData(HttpTransferPathData.HttpTransferPathDataKey, new HttpTransferPathData { ArtifactId = -1, RemoteGuid = name });
			// Without LargeFileProgressEnabled the LargeFileProgress event is not raised, and the
			// list stays empty.
			var context = new TransferContext { LargeFileProgressEnabled = true };
			var progress = new List<(long, long)>();
			context.LargeFileProgress += (s, e) => progress.Add((e.TotalTransferredBytes, e.TotalBytes));

			ITransferResult downloaded = this.Run(false, "Secret1234", false, new[] { path }, context);

			Assert.Equal(TransferStatus.Successful, downloaded.Status);
			Assert.Contains((2500L, 2500L), progress);
		}

		[Fact]
		public void X7_ConnectionCheckPassesAgainstTheStandInAndRemovesItsFile()
		{
			var messages = new List<string>();
			var diagnostics = new DiagnosticsContext();
			diagnostics.DiagnosticMessage += (s, e) => messages.Add(e.Message);
			using (RelativityTransferHost host = StandInFixture.Host(this.server, WorkspaceId))
			{
				IConnectionCheckResult check = StandInFixture.FindClient(host, new HttpClientConfiguration(), WellKnownTransferClient.Http).ConnectionCheckAsync(diagnostics).Result;

				Assert.True(check.IsSuccessful, check.Message);
				Assert.Contains(messages, m => m.Contains("Repository: " + this.FileShare));
				// The check's own test file must be gone afterwards.
				Assert.Empty(Directory.GetFiles(this.FileShare));
			}
		}

		[Fact]
		public async Task Upload_SendsTheFirstChunkByBeginFillAndTheRestByFileFillUnderTheServersName()
		{
			var fileIo = new RecordingFileIo();
			string source = Path.Combine(this.root, "250.bin");
			File.WriteAllBytes(source, Enumerable.Range(0, 250).Select(x => (byte)x).ToArray());

			// 250 bytes with a chunk size of 100 give calls of 100, 100 and 50 bytes. Only the
			// first call uses the requested name, and the later ones use the name the server
			// returned, "given".
			TransferPathResult result = await this.CreateService(fileIo, 100).UploadAsync(new TransferPath(source) { TargetPath = @"\\files\share\docs", TargetFileName = "asked" }, CancellationToken.None, null);

			Assert.Equal(new[] { @"BeginFill \\files\share\docs\ asked 100", @"FileFill \\files\share\docs\ given 100", @"FileFill \\files\share\docs\ given 50" }, fileIo.Calls);
			Assert.Equal((TransferPathStatus.Successful, 250L), (result.Status, result.BytesTransferred));
		}

		[Fact]
		public async Task Upload_WithoutATargetNameKeepsTheSourceFilesName()
		{
			var fileIo = new RecordingFileIo();
			string source = Path.Combine(this.root, "10.bin");
			File.WriteAllBytes(source, new byte[10]);

			await this.CreateService(fileIo, 100).UploadAsync(new TransferPath(source) { TargetPath = @"\\files\share\docs" }, CancellationToken.None, null);

			// 10 bytes fit in one 100-byte chunk, so one BeginFill carries the source's own file
			// name.
			Assert.Equal(@"BeginFill \\files\share\docs\ 10.bin 10", fileIo.Calls.Single());
		}

		[Fact]
		public async Task Upload_RemovesTheHalfWrittenFileWhenAChunkFails()
		{
			// FailingFill 2 hits the first FileFill, because BeginFill is call 1 in the count.
			var fileIo = new RecordingFileIo { FailingFill = 2 };
			string source = Path.Combine(this.root, "250.bin");
			File.WriteAllBytes(source, new byte[250]);

			IOException error = await Assert.ThrowsAsync<IOException>(() => this.CreateService(fileIo, 100).UploadAsync(new TransferPath(source) { TargetPath = @"\\files\share", TargetFileName = "asked" }, CancellationToken.None, null));

			Assert.Equal("disk full", error.Message);
			// The cleanup uses the server's name "given", not the requested one.
			Assert.Equal(@"RemoveFill \\files\share\ given", fileIo.Calls.Last());
		}

		[Fact]
		public void ErrorCodes_MapTheServersAnswerAndTheExceptionToAMessageCodeAndPathStatus()
		{
			WebException notFound = Assert.Throws<WebException>(() => WebRequest.Create(new Uri(this.server.BaseAddress, "no/such/route")).GetResponse());
			// Port 1 on the loopback address is expected to refuse the connection.
			WebException refused = Assert.Throws<WebException>(() => WebRequest.Create("http://127.0.0.1:1/").GetResponse());
			var resolver = new Relativity.Transfer.Http.Paths.HttpPathStatusResolver(new Relativity.Transfer.Paths.PathStatusResolver(new ClientConfiguration { FileNotFoundErrorsRetry = true, PermissionErrorsRetry = true }));

			Assert.Equal((404, "The HTTP file transfer failed."), (HttpErrorCodes.GetErrorCode(notFound), HttpErrorCodes.GetErrorMessage(notFound)));
			Assert.Equal("Cannot connect to the Relativity web server.", HttpErrorCodes.GetErrorMessage(refused));
			Assert.Equal(("plain", 5), (HttpErrorCodes.GetErrorMessage(new InvalidOperationException("plain")), HttpErrorCodes.GetErrorCode(new IOException("x", 5))));
			// One exception type per path status, in this order: fatal, not found, permissions,
			// failed.
			Assert.Equal(
				new[] { TransferPathStatus.Fatal, TransferPathStatus.FileNotFound, TransferPathStatus.PermissionsError, TransferPathStatus.Failed },
				new Exception[] { new ArgumentNullException("x"), new FileNotFoundException(), new UnauthorizedAccessException(), new IOException() }.Select(resolver.Resolve).ToArray());
		}

		[Fact]
		public void PathLength_TargetsUpTo259CharactersPassAndLongerOnesAreRefused()
		{
			IPathValidationProvider provider = new HttpPathValidationFactory(new ListLog()).CreatePathValidationProvider();
			// A length of 222 plus one separator plus 36 gives 259 characters, which passes. A
			// 37-character name makes 260, which throws.
			string folder = "/" + new string('d', 221);

			Assert.True(provider.Validate(new TransferPath("/src/a.bin", folder, TransferDirection.Upload, new string('f', 36))).IsOk);
			Assert.Throws<PathTooLongException>(() => provider.Validate(new TransferPath("/src/a.bin", folder, TransferDirection.Upload, new string('f', 37))));
		}

		/// <summary>
		/// A job of the HTTP client for the paths: uploads into the workspace's file share, downloads into "back".
		/// </summary>
		private ITransferResult Run(bool upload, string password, bool legacyWebApi, IEnumerable<TransferPath> paths, TransferContext context = null)
		{
			// A new host for each job, using the given password, so a wrong one fails only this
			// job.
			using (RelativityTransferHost host = StandInFixture.Host(this.server, WorkspaceId, password))
			{
				// Retries are off, so any failure shows up at once. The chunk size of 1000 drives
				// the chunk counts in X6.
				var configuration = new HttpClientConfiguration { HttpChunkSize = 1000, MaxHttpRetryAttempts = 0, MaxJobRetryAttempts = 0, UseLegacyWebApi = legacyWebApi };
				ITransferClient client = StandInFixture.FindClient(host, configuration, WellKnownTransferClient.Http);
				string target = upload ? this.FileShare : Path.Combine(this.root, "back");
				ITransferRequest request = upload ? TransferRequest.ForUploadJob(target, context ?? new TransferContext()) : TransferRequest.ForDownloadJob(target, context ?? new TransferContext());
				request.SubmitApmMetrics = false;
				using (ITransferJob job = client.CreateJobAsync(request).Result)
				{
					foreach (TransferPath path in paths)
					{
						// Every path's TargetPath is overwritten with the job's target, so callers
						// set only names.
						path.TargetPath = target;
						job.AddPath(path);
					}

					// Blocking on .Result wraps job failures in an AggregateException, which the
					// bad-credentials test expects.
					return job.CompleteAsync().Result;
				}
			}
		}

		/// <summary>
		/// The client's file transfer service, talking to the given file I/O service.
		/// </summary>
		private FileTransferService CreateService(IFileIoService fileIo, int chunkSize)
		{
			var connection = new RelativityConnectionInfo(this.server.BaseAddress, new BasicAuthenticationCredential("jsmith", "Secret1234"), WorkspaceId);
			var service = new FileTransferService(connection, new Workspace(), new HttpClientConfiguration { HttpChunkSize = chunkSize }, new FileSystemService(), new ListLog());
			// The private field is found by name. If the field is renamed, GetField returns null
			// and SetValue throws a NullReferenceException.
			typeof(FileTransferService).GetField("fileIoService", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(service, fileIo);
			return service;
		}

		/// <summary>
		/// Records the calls; the server names the file "given", and the fill numbered <see cref="FailingFill"/> fails.
		/// </summary>
		private sealed class RecordingFileIo : IFileIoService
		{
			public List<string> Calls { get; } = new List<string>();

			public int FailingFill { get; set; }

			public int MaxRetryAttempts { get; set; }

			public Task<IoResponse> BeginFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
			{
				this.Calls.Add($"BeginFill {targetPath} {fileName} {data.Length}");
				return Task.FromResult(new IoResponse { Success = true, Filename = "given" });
			}

			public Task<IoResponse> FileFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
			{
				this.Calls.Add($"FileFill {targetPath} {fileName} {data.Length}");
				// The count includes the BeginFill call, so FailingFill counts every call recorded
				// so far.
				bool fails = this.Calls.Count == this.FailingFill;
				return Task.FromResult(new IoResponse { Success = !fails, ErrorMessage = fails ? "disk full" : null });
			}

			public Task RemoveFillAsync(int workspaceId, string targetPath, string fileGuid, CancellationToken token)
			{
				this.Calls.Add($"RemoveFill {targetPath} {fileGuid}");
				return Task.FromResult(true);
			}

			/// <summary>
			/// Members the tests never use throw, so an unexpected call fails the test.
			/// </summary>
			public Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token) => throw new NotSupportedException();

			public Task<string[][]> GetDefaultRepositorySpaceReportAsync(int workspaceId, CancellationToken token) => throw new NotSupportedException();

			public Task DownloadFileAsync(string targetFile, TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress) => throw new NotSupportedException();

			public void Dispose()
			{
			}
		}
	}
}
