/*
 * Registers the HTTP transfer client for MEF discovery and turns transfer requests into running
 * jobs. Each job gets its own FileTransferService, wrapped in an HttpTransferCommand that a
 * TransferEngineJob runs; support and connection checks are handled by the overrides below.
 */
using System;
using System.ComponentModel.Composition;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.Http
{
	[TransferClientMetadata(Attributes = TransferClientAttributes.Default | TransferClientAttributes.RequireLogin,
		Client = WellKnownTransferClient.Http,
		Company = "kCura Corporation",
		Copyright = "Copyright © kCura Corp 2017",
		Description = HttpTransferClient.Description,
		Id = "18F9E382-288C-4B6D-8AE8-FBA4D88CD841",
		DisplayName = "Web",
		Name = "Http",
		Version = "1.0")]
	[Export(typeof(ITransferClient))]
	internal sealed class HttpTransferClient : TransferClientBase
	{
		internal const string Description = "The document repository is accessed through the Relativity web service API over standard HTTP.  This is the slowest of all methods, but is always available.";

		/// <summary>
		/// MEF supplies the connection info, logger and configuration by contract name, and the
		/// workspace service is built from them.
		/// </summary>
		[ImportingConstructor]
		public HttpTransferClient([Import("RelativityConnectionInfo")] RelativityConnectionInfo connectionInfo, [Import("Logger")] ITransferLog log, [Import("ClientConfiguration")] ClientConfiguration configuration) : this(connectionInfo, new WorkspaceService(connectionInfo, configuration, log), log, configuration)
		{
		}

		/// <summary>
		/// Passes the fixed client id, the "Http" name, the "Web" display name and a path
		/// validation factory sharing the logger.
		/// </summary>
		public HttpTransferClient(RelativityConnectionInfo connectionInfo, IWorkspaceService workspaceService, ITransferLog log, ClientConfiguration configuration) : base(connectionInfo, configuration, workspaceService, log, new Guid("18F9E382-288C-4B6D-8AE8-FBA4D88CD841"), WellKnownTransferClient.Http, "Http", "Web", new HttpPathValidationFactory(log))
		{
		}

		protected override async Task<ITransferJob> OnCreateJobAsync(ITransferRequest request, CancellationToken token)
		{
			// Converts a generic configuration the same way HttpConnectionService does, so every
			// service below receives the HTTP settings type.
			var httpConfig = Configuration as HttpClientConfiguration ?? new HttpClientConfiguration(Configuration);
			var transferJobService = this.CreateTransferJobService(request, httpConfig, token);

			var transferService = new FileTransferService(ConnectionInfo, Workspace, httpConfig, FileSystemService, Log);

			var httpCommand = new HttpTransferCommand(Log, request, transferJobService, this.FileSystemService, httpConfig, transferService);

			var job = new TransferEngineJob(Log, request, transferJobService, httpConfig, ServiceFactory, httpCommand);
			// The job is started before it is returned, so callers receive a running job.
			await job.StartAsync(token).ConfigureAwait(false);

			return job;
		}

		protected override Task<ISupportCheckResult> OnSupportCheckAsync(CancellationToken token)
		{
			// Support is unconditional; no environment check is made.
			return Task.FromResult<ISupportCheckResult>(
					new SupportCheckResult
					{
						IsSupported = true
					});
		}

		protected override async Task<IConnectionCheckResult> OnExecConnectionCheckAsync(DiagnosticsContext context, CancellationToken token)
		{
			// The connection service is disposed once the check finishes, whatever its outcome.
			using (var service = new HttpConnectionService(ConnectionInfo, Workspace, Configuration, FileSystemService, Log, context))
			{
				return await service.ExecConnectionCheckAsync(token).ConfigureAwait(false);
			}
		}
	}
}
