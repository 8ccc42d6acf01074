namespace Relativity.Transfer.AzureFiles
{
	using System;
	using System.ComponentModel.Composition;
	using System.Diagnostics.CodeAnalysis;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Defines the AzureFiles implementation of a <see cref="ITransferClient" />.
	/// </summary>
	[Export(typeof(ITransferClient))]
	[TransferClientMetadata(
		Attributes = TransferClientAttributes.Recommended,
		Company = "Sample Vendor Inc.",
		Copyright = "© Sample Vendor",
		DisplayName = "Azure Files",
		Client = WellKnownTransferClient.AzureFiles,
		Description = "A client that uses Azure Files technology to transfer files.",
		Id = "302B33BB-1CC5-4901-B1CD-78D755986E7A",
		Name = "Azure Files",
		Version = "1.0")]
	public class AzureFilesTransferClient : TransferClientBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesTransferClient" /> class.
		/// </summary>
		/// <param name="connectionInfo">The rsapi credential object.</param>
		/// <param name="log">The log.</param>
		/// <param name="configuration">The configuration.</param>
		[ImportingConstructor]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "The assertion handles this already.")]
		public AzureFilesTransferClient(
			[Import("RelativityConnectionInfo")] RelativityConnectionInfo connectionInfo,
			[Import("Logger")] ITransferLog log,
			[Import("ClientConfiguration")] ClientConfiguration configuration)
			: this(connectionInfo, new WorkspaceService(connectionInfo, log, configuration.MaxHttpRetryAttempts, configuration.HttpTimeoutSeconds), log, configuration)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesTransferClient" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="workspaceService">The workspace service.</param>
		/// <param name="log">The log.</param>
		/// <param name="configuration">The client configuration.</param>
		public AzureFilesTransferClient(RelativityConnectionInfo connectionInfo, IWorkspaceService workspaceService, ITransferLog log, ClientConfiguration configuration)
			: base(
				connectionInfo,
				configuration,
				workspaceService,
				log,
				new Guid("302B33BB-1CC5-4901-B1CD-78D755986E7A"),
				WellKnownTransferClient.AzureFiles,
				"Azure Files",
				"Azure Files")
		{
		}

		/// <summary>
		/// Executes the Windows Azure connection check asynchronously yielding a value indicating whether the client can connect to the remote destination.
		/// </summary>
		/// <param name="context">The diagnostics context</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// true if there was a successful connection; otherwise false.
		/// </returns>
		protected override Task<IConnectionCheckResult> OnExecConnectionCheckAsync(DiagnosticsContext context, CancellationToken token)
		{
			// Reports a default result without contacting storage.
			return Task.FromResult<IConnectionCheckResult>(new ConnectionCheckResult());
		}

		/// <inheritdoc/>
		protected override Task<ISupportCheckResult> OnSupportCheckAsync(CancellationToken token)
		{
			// Support is unconditional; this client has no environment prerequisites checked here.
			return Task.FromResult<ISupportCheckResult>(new SupportCheckResult { IsSupported = true });
		}

		/// <inheritdoc cref="TransferClientBase.OnCreateJobAsync" />
		protected override async Task<ITransferJob> OnCreateJobAsync(ITransferRequest request, CancellationToken token)
		{
			// Each job gets its own configuration copy, so the job's changes do not alter the
			// client's configuration.
			var config = new AzureFilesClientConfiguration(this.Configuration);
			var jobService = this.CreateTransferJobService(request, config, token);
			var command = new AzureFilesTransferCommand(this.Log, request, jobService, this.FileSystemService, config);
			// Both path resolvers map UNC paths against the workspace default file share.
			var job = new TransferEngineJob(
				this.Log,
				request,
				jobService,
				config,
				this.CreateRelativityServiceFactory(),
				command,
				new AzureFilesUncPathResolver(this.Workspace.DefaultFileShareUncPath),
				new AzureFilesUncPathResolver(this.Workspace.DefaultFileShareUncPath));

			// The job is already running when it is returned to the caller.
			await job.StartAsync(token).ConfigureAwait(false);
			return job;
		}

		/// <summary>
		/// When overridden by a derived class, provides additional implementation for the AutoConfig method.
		/// Override this to do any additional logic for auto configuring after recommended configuration 
		/// has been applied (plus validated) but before the configuration is saved. If throwing an exception, 
		/// ensure the the exception type is <see cref="TransferException"/>
		/// </summary>
		/// <param name="token">The CancellationToken that can be used to poll for cancellation.</param>
		/// <returns>A completed task since this method is not asynchronous.</returns>
		protected override Task OnAutoConfigAsync(CancellationToken token)
		{
			// No extra auto-configuration is applied beyond the base behavior.
			return Task.FromResult(true);
		}
	}
}
