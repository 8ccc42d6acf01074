/*
 * Provides the direct file-share transfer client, exported through MEF as an ITransferClient. A
 * support check first requires file-share connection info under this connection's key in the
 * shared transfer cache, and only then runs connectivity diagnostics. Auto-configuration applies
 * discovered settings to a file-share configuration and copies them back into the base
 * configuration. Job creation builds a transfer command and engine job and starts it before
 * returning. Each operation uses Configuration directly when it is already a
 * FileShareClientConfiguration, otherwise it wraps it in a new one.
 */
using System;
using System.ComponentModel.Composition;
using System.Runtime.Caching;
using System.Threading;
using System.Threading.Tasks;
using Polly;

namespace Relativity.Transfer.FileShare
{
	/// <summary>
	/// The Id here must match the Guid parsed in the constructor that passes identity values to the
	/// base class.
	/// </summary>
	[TransferClientMetadata(Id = "0315D6C7-FF07-41E2-9C25-16573FC6B9DE", Attributes = (TransferClientAttributes)33, Client = WellKnownTransferClient.FileShare, Name = "File-Share", DisplayName = "Direct", Version = "1.0", Copyright = "Copyright © kCura Corp 2017", Company = "kCura Corporation", Description = FileShareTransferClient.Description)]
	[Export(typeof(ITransferClient))]
	internal class FileShareTransferClient : TransferClientBase
	{
		internal const string Description = "File-Share mode is significantly faster than Web mode.  To use File-Share mode, you must:\r\n\r\n - Have Windows rights to the document file share.\r\n - Be logged into the document file share network.\r\n\r\nIf you meet the above criteria, Relativity will automatically load in File-Share mode.  If you are loading in Web mode and think you should have File-Share mode, contact your Relativity Administrator to establish the correct rights.";

		/// <summary>
		/// MEF calls this constructor, resolving the three named imports and building a
		/// WorkspaceService from them.
		/// </summary>
		[ImportingConstructor]
		public FileShareTransferClient([Import("RelativityConnectionInfo")] RelativityConnectionInfo connectionInfo, [Import("Logger")] ITransferLog log, [Import("ClientConfiguration")] ClientConfiguration configuration)
		  : this(connectionInfo, new WorkspaceService(connectionInfo, configuration, log), log, configuration)
		{
		}

		/// <summary>
		/// Lets a caller supply its own IWorkspaceService; the Guid, client enum and names passed
		/// on must stay in step with the metadata attribute.
		/// </summary>
		public FileShareTransferClient(RelativityConnectionInfo connectionInfo, IWorkspaceService workspaceService, ITransferLog log, ClientConfiguration configuration)
		  : base(connectionInfo, configuration, workspaceService, log, Guid.Parse("0315D6C7-FF07-41E2-9C25-16573FC6B9DE"), WellKnownTransferClient.FileShare, "File-Share", "Direct")
		{
		}

		protected override async Task<ISupportCheckResult> OnSupportCheckAsync(CancellationToken token)
		{
			// The using block disposes the repository on both return paths, including the early
			// unsupported result.
			using (MemoryCacheRepository cacheRepository = new MemoryCacheRepository(TransferCache.Default))
			{
				string connectionInfoKey = FileShareMemoryCacheKeys.CreateFileShareConnectionInfoKey(base.ConnectionInfo);
				// Without cached FileShareConnectionInfo for this connection, support is denied
				// with no diagnostics run.
				if (cacheRepository.SelectByKey<FileShareConnectionInfo>(connectionInfoKey) == null)
				{
					return new SupportCheckResult()
					{
						ErrorMessage = Resources.FileShareStrings.FileShareTestConnectionNoWorkspaceFileShareMessage,
						IsSupported = false
					};
				}
				// Diagnostics get the file-system service and log from the base class along with a
				// file-share configuration.
				FileShareDiagnosticsService diagnosticsService = new FileShareDiagnosticsService(base.Configuration as FileShareClientConfiguration ?? new FileShareClientConfiguration((ClientConfiguration)(base.Configuration)), base.FileSystemService, base.Log);
				return await diagnosticsService.TestConnectivityAsync(token).ConfigureAwait(continueOnCapturedContext: false);
			}
		}

		protected override async Task<ITransferJob> OnCreateJobAsync(ITransferRequest request, CancellationToken token)
		{
			FileShareClientConfiguration configuration = base.Configuration as FileShareClientConfiguration ?? new FileShareClientConfiguration((ClientConfiguration)(base.Configuration));
			ITransferJobService jobService = CreateTransferJobService(request, configuration, token);
			FileShareTransferCommand command = new FileShareTransferCommand(base.Log, request, jobService, base.FileSystemService, configuration);
			TransferEngineJob job = new TransferEngineJob(base.Log, request, jobService, configuration, base.ServiceFactory, command);
			// The job is started before it is returned, so callers receive a running job.
			await job.StartAsync(token).ConfigureAwait(continueOnCapturedContext: false);
			return job;
		}

		protected override async Task OnAutoConfigAsync(CancellationToken token)
		{
			using (MemoryCacheRepository cacheRepository = new MemoryCacheRepository(TransferCache.Default))
			{
				FileShareClientConfiguration configuration = base.Configuration as FileShareClientConfiguration ?? new FileShareClientConfiguration((ClientConfiguration)(base.Configuration));
				FileShareAutoConfigService autoConfigProcessor = new FileShareAutoConfigService(cacheRepository, base.WorkspaceService, base.FileSystemService);
				await autoConfigProcessor.ApplyAsync(configuration, token).ConfigureAwait(continueOnCapturedContext: false);
				// The settings were applied to the local configuration, which may be a separate
				// object built from Configuration, so they are copied back onto the base
				// configuration here.
				base.Configuration.Copy(configuration, true);
			}
		}

		[Obsolete("This enumeration support will be removed in next release. In order to perform file enumeration use EnumerationBuilder and IEnumerationOrchestrator")]
		protected override IPathEnumerator OnCreateRemotePathEnumerator()
		{
			// Remote paths are enumerated through the local file-system service, with the base
			// class path validation.
			return new LocalPathEnumerator(base.FileSystemService, base.PathValidationProvider, base.Log);
		}

		protected override async Task<IConnectionCheckResult> OnExecConnectionCheckAsync(DiagnosticsContext context, CancellationToken token)
		{
			// The connection service is disposed once the check completes or fails.
			using (FileShareConnectionService connService = new FileShareConnectionService(base.ConnectionInfo, base.Configuration, base.FileSystemService, base.Log, context))
			{
				return await connService.ExecConnectionCheckAsync(token).ConfigureAwait(continueOnCapturedContext: false);
			}
		}
	}
}
