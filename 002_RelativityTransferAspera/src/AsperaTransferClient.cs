namespace Relativity.Transfer.Aspera
{
	using System;
	using System.ComponentModel.Composition;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.Transfer.Aspera.Paths;

	/// <summary>
	/// The Aspera transfer client: its jobs hand each path to a FASP session (<see cref="AsperaFaspService"/>) and
	/// take the path statuses, issues and statistics from the session's events.
	/// </summary>
	[Export(typeof(ITransferClient))]
	[TransferClientMetadata(
		Attributes = TransferClientAttributes.HighSpeed | TransferClientAttributes.Uploader | TransferClientAttributes.Downloader,
		Client = WellKnownTransferClient.Aspera,
		Company = "kCura Corporation",
		Copyright = "Copyright © kCura Corp 2017",
		Description = AsperaTransferClient.Description,
		DisplayName = TransferClientConstants.AsperaClientDisplayName,
		Id = TransferClientConstants.AsperaClientId,
		Name = TransferClientConstants.AsperaClientName,
		Version = "1.0")]
	internal class AsperaTransferClient : TransferClientBase
	{
		internal const string Description = "Aspera mode transfers files over FASP, a high-speed protocol, between this machine and the Aspera server of the workspace's file share.";

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaTransferClient"/> class: the MEF entry point, which
		/// builds its own workspace service.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="configuration">The client configuration.</param>
		[ImportingConstructor]
		public AsperaTransferClient([Import("RelativityConnectionInfo")] RelativityConnectionInfo connectionInfo, [Import("Logger")] ITransferLog log, [Import("ClientConfiguration")] ClientConfiguration configuration)
			: this(connectionInfo, new WorkspaceService(connectionInfo, configuration, log), log, configuration)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaTransferClient"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="workspaceService">The workspace service.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="configuration">The client configuration.</param>
		public AsperaTransferClient(RelativityConnectionInfo connectionInfo, IWorkspaceService workspaceService, ITransferLog log, ClientConfiguration configuration)
			: base(connectionInfo, configuration, workspaceService, log, new Guid(TransferClientConstants.AsperaClientId), WellKnownTransferClient.Aspera, TransferClientConstants.AsperaClientName, TransferClientConstants.AsperaClientDisplayName, new AsperaPathValidationFactory(log, configuration))
		{
		}

		/// <inheritdoc />
		protected override async Task OnAutoConfigAsync(CancellationToken token)
		{
			// The credential comes from the target file share, the configuration, its aspera-* keys or the workspace.
			AsperaAutoConfigService service = new AsperaAutoConfigService(this.WorkspaceService, this.Log);
			await service.ApplyAsync(this.Configuration, token).ConfigureAwait(false);
		}

		/// <inheritdoc />
		protected override async Task<ITransferJob> OnCreateJobAsync(ITransferRequest request, CancellationToken token)
		{
			AsperaClientConfiguration configuration = this.GetAsperaConfiguration();
			ITransferJobService jobService = new TransferJobService(request, configuration, new PrimaryKeyGenerator(), new AlternateKeyGenerator(this.FileSystemService), this.Log, token);
			AsperaTransferCommand command = new AsperaTransferCommand(this.Log, request, jobService, this.FileSystemService, configuration);
			TransferEngineJob job = new TransferEngineJob(
				this.Log,
				request,
				jobService,
				configuration,
				this.ServiceFactory,
				command,
				new AsperaUncPathResolver(this.Workspace.DefaultFileShareUncPath, configuration.DocRootLevels), // Used for downloads
				new AsperaUncPathResolver(this.Workspace.DefaultFileShareUncPath, configuration.DocRootLevels)); // Used for uploads
			await job.StartAsync(token).ConfigureAwait(false);
			return job;
		}

		/// <inheritdoc />
		protected override async Task<IConnectionCheckResult> OnExecConnectionCheckAsync(DiagnosticsContext context, CancellationToken token)
		{
			AsperaDiagnosticsService service = new AsperaDiagnosticsService(this.ConnectionInfo, this.GetAsperaConfiguration(), context, this.FileSystemService, this.Log);
			ISupportCheckResult result = await service.TestConnectivityAsync(token).ConfigureAwait(false);
			return new ConnectionCheckResult
			{
				ClientId = this.Id,
				IsSuccessful = result.IsSupported,
				Message = result.ErrorMessage,
			};
		}

		/// <inheritdoc />
		protected override Task<ISupportCheckResult> OnSupportCheckAsync(CancellationToken token)
		{
			AsperaDiagnosticsService service = new AsperaDiagnosticsService(this.ConnectionInfo, this.GetAsperaConfiguration(), new DiagnosticsContext(), this.FileSystemService, this.Log);
			return service.TestConnectivityAsync(token);
		}

		private AsperaClientConfiguration GetAsperaConfiguration()
		{
			// A plain configuration is wrapped; the copy keeps its values and its credential.
			return this.Configuration as AsperaClientConfiguration ?? new AsperaClientConfiguration(this.Configuration);
		}
	}
}
