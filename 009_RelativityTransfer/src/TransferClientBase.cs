namespace Relativity.Transfer
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// The base of the transfer clients (file share, HTTP, Aspera, Azure): it holds the connection,
	/// configuration, log and workspace, configures the client once before its first support check or
	/// job, and leaves the client's own work to the On… methods.
	/// </summary>
	public abstract class TransferClientBase : ITransferClient
	{
		private readonly SemaphoreSlim autoConfigLock = new SemaphoreSlim(1, 1);

		private IRelativityServiceFactory serviceFactory;

		private bool autoConfigured;

		private bool disposed;

		protected TransferClientBase(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IWorkspaceService workspaceService, ITransferLog log, Guid id, WellKnownTransferClient client, string name, string displayName)
			: this(connectionInfo, configuration, workspaceService, log, id, client, name, displayName, new DefaultPathValidationFactory())
		{
		}

		protected TransferClientBase(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IWorkspaceService workspaceService, ITransferLog log, Guid id, WellKnownTransferClient client, string name, string displayName, IPathValidationFactory pathValidationFactory)
		{
			if (pathValidationFactory == null)
			{
				throw new ArgumentNullException(nameof(pathValidationFactory));
			}

			this.ConnectionInfo = connectionInfo ?? throw new ArgumentNullException(nameof(connectionInfo));
			this.Configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
			this.WorkspaceService = workspaceService ?? throw new ArgumentNullException(nameof(workspaceService));
			this.Log = log ?? throw new ArgumentNullException(nameof(log));
			this.Id = id;
			this.Client = client;
			this.Name = name;
			this.DisplayName = displayName;
			this.FileSystemService = ServiceObjectLocator.GetService<IFileSystemService>();
			this.PathValidationProvider = pathValidationFactory.CreatePathValidationProvider();
		}

		public WellKnownTransferClient Client { get; }

		public RelativityConnectionInfo ConnectionInfo { get; }

		public ClientConfiguration Configuration { get; }

		public string DisplayName { get; }

		public Guid Id { get; }

		public string Name { get; }

		protected IFileSystemService FileSystemService { get; }

		protected ITransferLog Log { get; }

		protected IPathValidationProvider PathValidationProvider { get; }

		/// <summary>
		/// Gets the factory of the server's services, made on first use.
		/// </summary>
		protected IRelativityServiceFactory ServiceFactory => this.serviceFactory ?? (this.serviceFactory = this.CreateRelativityServiceFactory());

		/// <summary>
		/// Gets the workspace of the connection, read before the client is configured.
		/// </summary>
		protected Workspace Workspace { get; private set; }

		protected IWorkspaceService WorkspaceService { get; }

		public Task<IConnectionCheckResult> ConnectionCheckAsync(DiagnosticsContext context)
		{
			return this.ConnectionCheckAsync(context, CancellationToken.None);
		}

		public async Task<IConnectionCheckResult> ConnectionCheckAsync(DiagnosticsContext context, CancellationToken token)
		{
			if (context == null)
			{
				throw new ArgumentNullException(nameof(context));
			}

			// The check works on the workspace the auto-configuration reads (the HTTP check uploads into its file share).
			await this.AutoConfigAsync(token).ConfigureAwait(false);
			return await this.OnExecConnectionCheckAsync(context, token).ConfigureAwait(false);
		}

		public Task<ITransferJob> CreateJobAsync(ITransferRequest request)
		{
			return this.CreateJobAsync(request, CancellationToken.None);
		}

		public async Task<ITransferJob> CreateJobAsync(ITransferRequest request, CancellationToken token)
		{
			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			await this.AutoConfigAsync(token).ConfigureAwait(false);
			return await this.OnCreateJobAsync(request, token).ConfigureAwait(false);
		}

		[Obsolete("This enumeration support will be removed in next release. In order to perform file enumeration use EnumerationBuilder and IEnumerationOrchestrator")]
		public IPathEnumerator CreatePathEnumerator(bool local)
		{
			return local ? this.OnCreateLocalPathEnumerator() : this.OnCreateRemotePathEnumerator();
		}

		public IBatchSerializer CreateBatchSerializer(string batchDirectory, TransferDirection direction, PathEnumeratorContext context)
		{
			return new BatchSerializer(batchDirectory, direction, context, this.PathValidationProvider, this.Log);
		}

		public Task<Workspace> GetWorkspaceAsync()
		{
			return this.GetWorkspaceAsync(CancellationToken.None);
		}

		public Task<Workspace> GetWorkspaceAsync(CancellationToken token)
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, token);
		}

		public Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, CancellationToken token)
		{
			return this.WorkspaceService.GetWorkspaceAsync(workspaceArtifactId, token);
		}

		public Task<ITransferResult> TransferAsync(ITransferRequest request)
		{
			return this.TransferAsync(request, CancellationToken.None);
		}

		/// <summary>
		/// Runs a job for the request's paths and waits for its result.
		/// </summary>
		public async Task<ITransferResult> TransferAsync(ITransferRequest request, CancellationToken token)
		{
			using (ITransferJob job = await this.CreateJobAsync(request, token).ConfigureAwait(false))
			{
				await job.AddPathsAsync(request.Paths, token).ConfigureAwait(false);
				return await job.CompleteAsync(token).ConfigureAwait(false);
			}
		}

		public Task<ISupportCheckResult> SupportCheckAsync()
		{
			return this.SupportCheckAsync(CancellationToken.None);
		}

		public async Task<ISupportCheckResult> SupportCheckAsync(CancellationToken token)
		{
			await this.AutoConfigAsync(token).ConfigureAwait(false);
			return await this.OnSupportCheckAsync(token).ConfigureAwait(false);
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Creates the factory of the server's services for this client's connection.
		/// </summary>
		protected virtual IRelativityServiceFactory CreateRelativityServiceFactory()
		{
			return new ServiceFactory(this.ConnectionInfo, this.Configuration, this.Log, this.PathValidationProvider);
		}

		protected ITransferJobService CreateTransferJobService(ITransferRequest request, ClientConfiguration configuration, CancellationToken token)
		{
			return new TransferJobService(request, configuration, this.Log, token);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (this.disposed)
			{
				return;
			}

			if (disposing)
			{
				this.autoConfigLock.Dispose();
			}

			this.disposed = true;
		}

		/// <summary>
		/// Configures the client from the workspace just read; a client needing nothing more (HTTP) does not override it.
		/// </summary>
		protected virtual Task OnAutoConfigAsync(CancellationToken token)
		{
			return Task.CompletedTask;
		}

		protected abstract Task<ITransferJob> OnCreateJobAsync(ITransferRequest request, CancellationToken token);

		protected virtual IPathEnumerator OnCreateLocalPathEnumerator()
		{
			return new LocalPathEnumerator(this.FileSystemService, this.PathValidationProvider, this.Log);
		}

		/// <summary>
		/// Creates the enumerator of the client's remote storage; a client without one does not override it.
		/// </summary>
		protected virtual IPathEnumerator OnCreateRemotePathEnumerator()
		{
			throw new NotSupportedException(CoreStrings.RemotePathEnumeratorNotSupported);
		}

		protected abstract Task<IConnectionCheckResult> OnExecConnectionCheckAsync(DiagnosticsContext context, CancellationToken token);

		protected abstract Task<ISupportCheckResult> OnSupportCheckAsync(CancellationToken token);

		/// <summary>
		/// Reads the workspace and configures the client, once for the client's life.
		/// </summary>
		private async Task AutoConfigAsync(CancellationToken token)
		{
			await this.autoConfigLock.WaitAsync(token).ConfigureAwait(false);
			try
			{
				if (this.autoConfigured)
				{
					return;
				}

				this.Workspace = await this.GetWorkspaceAsync(token).ConfigureAwait(false);
				await this.OnAutoConfigAsync(token).ConfigureAwait(false);
				this.autoConfigured = true;
			}
			finally
			{
				this.autoConfigLock.Release();
			}
		}
	}
}
