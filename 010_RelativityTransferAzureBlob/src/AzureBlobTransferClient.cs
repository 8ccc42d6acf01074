using System;
using System.ComponentModel.Composition;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.AzureBlob.Resources;

namespace Relativity.Transfer.AzureBlob
{
	/// <summary>
	/// An Azure Blob transfer client.
	/// </summary>
	[Export(typeof(ITransferClient))]
	[TransferClientMetadata(
		Attributes = TransferClientAttributes.Downloader | TransferClientAttributes.Uploader,
		Client = WellKnownTransferClient.AzureBlob,
		Company = "Relativity ODA LLC",
		Copyright = "© Relativity",
		Description = "A client that uses Azure Blob technology to transfer files.",
		DisplayName = "Azure Blob",
		Id = "962EE9FF-6E12-4EBF-A0C3-F2BB5B1547C4",
		Name = "Azure Blob",
		Version = "1.0")]
	public class AzureBlobTransferClient : TransferClientBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AzureBlobTransferClient" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="configuration">The Azure Blob client configuration</param>
		[ImportingConstructor]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "The assertion handles this already.")]
		public AzureBlobTransferClient(
			[Import("RelativityConnectionInfo")] RelativityConnectionInfo connectionInfo,
			[Import("Logger")] ITransferLog log,
			[Import("ClientConfiguration")] ClientConfiguration configuration)
			: this(
					connectionInfo,
					new WorkspaceService(connectionInfo, log, configuration.MaxHttpRetryAttempts, configuration.HttpTimeoutSeconds),
					log,
					configuration)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureBlobTransferClient" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="workspaceService">The workspace data service.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="configuration">The Azure Blob client configuration</param>
		public AzureBlobTransferClient(
			RelativityConnectionInfo connectionInfo,
			IWorkspaceService workspaceService,
			ITransferLog log,
			ClientConfiguration configuration) :
			base(
				connectionInfo,
				configuration,
				workspaceService,
				log,
				new Guid("962EE9FF-6E12-4EBF-A0C3-F2BB5B1547C4"),
				WellKnownTransferClient.AzureBlob,
				"Azure Blob",
				"Azure Blob")
		{
		}

		/// <summary>
		/// This method is called to execute an connection check against the source and destination.
		/// </summary>
		/// <param name="context">The diagnostics context.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>A connection check result.</returns>
		protected override Task<IConnectionCheckResult> OnExecConnectionCheckAsync(
			DiagnosticsContext context,
			CancellationToken token)
		{
			// No real check is made here; an empty result is always returned.
			return Task.FromResult((IConnectionCheckResult)new ConnectionCheckResult());
		}

		/// <summary>
		/// This method is called to execute a support check against the source and destination.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>A supported check result.</returns>
		protected override Task<ISupportCheckResult> OnSupportCheckAsync(CancellationToken token)
		{
			// Always reports the client as supported.
			return Task.FromResult((ISupportCheckResult)new SupportCheckResult
			{
				IsSupported = true
			});
		}

		/// <summary>
		/// This method is called to create a transfer job.
		/// </summary>
		/// <param name="request">The transfer request.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>A transfer job.</returns>
		protected override async Task<ITransferJob> OnCreateJobAsync(ITransferRequest request, CancellationToken token)
		{
			// Each job gets its own configuration copy built from the shared configuration's
			// properties.
			var config = new AzureBlobClientConfiguration(this.Configuration);
			ITransferJobService jobService = this.CreateTransferJobService(request, config, token);
			var azureCommand = new AzureBlobTransferCommand(this.Log, request, jobService, this.FileSystemService, config);

			var job = new TransferEngineJob(
				this.Log,
				request,
				jobService,
				config,
				this.CreateRelativityServiceFactory(),
				azureCommand,
				new AzureBlobUncPathResolver(this.Workspace.DefaultFileShareUncPath), // Used for export
				new AzureBlobUncPathResolver(this.Workspace.DefaultFileShareUncPath)); // Used for import
			await job.StartAsync(token).ConfigureAwait(false);
			return job;
		}

		/// <summary>
		/// This method is called to automatically configure the client.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		protected override Task OnAutoConfigAsync(CancellationToken token)
		{
			// Nothing needs auto-configuring, so this completes at once.
			return Task.FromResult(true);
		}
	}
}
