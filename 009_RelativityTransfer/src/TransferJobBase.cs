using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.Logging;
using Relativity.Transfer.Dto;
using Relativity.Transfer.Issues;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Side-loaded TAPI transfer job used to transfer items (files) to and from Relativity.
	/// </summary>
	/// <seealso cref="ITransferJob" />
	public abstract class TransferJobBase : ITransferJob
	{
		/// <summary>
		/// The lock object belongs to each job. Property access and retry handling on the same
		/// job therefore run one at a time.
		/// </summary>
		private readonly object SyncRoot = new object();
		private static readonly TimeSpan DefaultJobStartTime = TimeSpan.FromMinutes(5);
		private readonly int maxJobRetryAttempts;
		private readonly bool validateSourcePaths;
		private ITransferRequest currentRequest;
		private TransferJobStatus currentStatus;
		private ClientConfiguration configuration;
		private int lastChangedMinDataRate;
		private int lastChangedTargetDataRate;
		private bool disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferJobBase" /> class.
		/// </summary>
		/// <param name="log">The diagnostics context.</param>
		/// <param name="request">The side-loaded DTO.</param>
		/// <param name="jobService">The job service handling statistics and requests internally.</param>
		/// <param name="configuration">Defines the configuration for TAPI client.</param>
		/// <param name="serviceFactory">Initializes a new instance of the <see cref="IRelativityServiceFactory" /> interface.
		/// </param>
		protected TransferJobBase(ITransferLog log, ITransferRequest request, ITransferJobService jobService, ClientConfiguration configuration, IRelativityServiceFactory serviceFactory)
			: this(ServiceObjectLocator.GetService<IFileSystemService>(), log, request, jobService, configuration, serviceFactory)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferJobBase" /> class.
		/// </summary>
		/// <param name="fileSystemService">The file system service.</param>
		/// <param name="log">The diagnostics context.</param>
		/// <param name="request">The side-loaded DTO.</param>
		/// <param name="jobService">The job service handling statistics and requests internally.</param>
		/// <param name="configuration">Defines the configuration for TAPI client.</param>
		/// <param name="serviceFactory">Initializes a new instance of the <see cref="IRelativityServiceFactory" /> interface.
		/// </param>
		protected TransferJobBase(IFileSystemService fileSystemService, ITransferLog log, ITransferRequest request, ITransferJobService jobService, ClientConfiguration configuration, IRelativityServiceFactory serviceFactory)
		{
			if (fileSystemService == null)
			{
				throw new ArgumentNullException(nameof(fileSystemService));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (jobService == null)
			{
				throw new ArgumentNullException(nameof(jobService));
			}

			if (serviceFactory == null)
			{
				throw new ArgumentNullException(nameof(serviceFactory));
			}

			FileSystemService = fileSystemService;

			Configuration = configuration;
			maxJobRetryAttempts = configuration.MaxJobRetryAttempts;
			validateSourcePaths = configuration.ValidateSourcePaths;
			lastChangedMinDataRate = default;
			lastChangedTargetDataRate = default;

			Log = log;
			Request = request;
			Status = TransferJobStatus.NotStarted;

			JobService = jobService;
			ServiceFactory = serviceFactory;
			TargetRateValidator = serviceFactory.CreateTargetRateValidator();
			TargetRateThrottler = serviceFactory.CreateTargetRateThrottler();
			PathValidationProvider = serviceFactory.PathValidationProvider;
		}

		/// <summary>
		/// Gets the last changed min data rate.
		/// </summary>
		/// <value>
		/// The last changed min data rate value.
		/// </value> 
		public int ChangedMinDataRateMbps
		{
			get
			{
				lock (SyncRoot)
				{
					return lastChangedMinDataRate;
				}
			}

			private set
			{
				lock (SyncRoot)
				{
					lastChangedMinDataRate = value;
				}
			}
		}

		/// <summary>
		/// Gets changed target data rate.
		/// </summary>
		/// <value>
		/// The changed target data rate value.
		/// </value> 
		public int ChangedTargetDataRateMbps
		{
			get
			{
				lock (SyncRoot)
				{
					return lastChangedTargetDataRate;
				}
			}

			private set
			{
				lock (SyncRoot)
				{
					lastChangedTargetDataRate = value;
				}
			}
		}

		/// <summary>
		/// Gets the client configuration.
		/// </summary>
		/// <value>The client configuration.</value>
		public ClientConfiguration Configuration
		{
			get
			{
				lock (SyncRoot)
				{
					return configuration;
				}
			}

			private set
			{
				lock (SyncRoot)
				{
					configuration = value;
				}
			}
		}

		/// <summary>
		/// Gets a value indicating whether this instance is data rate change supported.
		/// </summary>
		/// <value> If true, the data rate can be changed</value>
		public virtual bool IsDataRateChangeSupported => false;

		/// <summary>
		/// Gets job service.
		/// </summary>
		public ITransferJobService JobService { get; private set; }

		/// <summary>
		/// Gets or sets the side-loaded DTO.
		/// </summary>
		/// <value>The side-loaded DTO.</value>
		public ITransferRequest Request
		{
			get
			{
				lock (SyncRoot)
				{
					return currentRequest;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					currentRequest = value;
				}
			}
		}

		/// <summary>
		/// Gets the wait time in-between transfer job retry attempts.
		/// </summary>
		/// <value>The wait time.</value>
		public TimeSpan RetryWaitPeriod => (Request.RetryStrategy ?? RetryStrategies.CreateExpBackoffStrategy()).Calculation(JobService.Statistics.RetryAttempt);

		/// <summary>
		/// Gets the transfer job status.
		/// </summary>
		/// <value>The transfer job status.</value>
		public TransferJobStatus Status
		{
			get
			{
				lock (SyncRoot)
				{
					return currentStatus;
				}
			}

			protected set
			{
				lock (SyncRoot)
				{
					currentStatus = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets a flag indicating that we're canceling the job from Dispose().
		/// </summary>
		internal bool IsCancelationFromDisposal { get; set; }

		/// <summary>
		///     Gets or sets a value indicating whether the cancellation check is bypassed.
		/// </summary>
		/// <remarks>Used to bypass awaiting the actual fire and forget Task responsible for sending batches to Kepler.</remarks>
		internal bool BypassCancelCheck { get; set; }

		/// <summary>
		///     Gets the logging context.
		/// </summary>
		protected ITransferLog Log { get; }

		/// <summary>
		///     Gets service factory.
		/// </summary>
		protected IRelativityServiceFactory ServiceFactory { get; }

		internal ITargetRateValidator TargetRateValidator { get; }

		internal ITargetRateThrottler TargetRateThrottler { get; }

		protected IFileSystemService FileSystemService { get; }

		/// <summary>
		///     Gets instance of source remote path resolver
		/// </summary>
		private IRemotePathResolver SourcePathResolver { get; set; }

		/// <summary>
		///     Gets instance of target remote path resolver
		/// </summary>
		private IRemotePathResolver TargetPathResolver { get; set; }

		private readonly List<long> totalRequestBytesPerAttempt = new List<long>();
		private readonly List<long> totalRequestFilesPerAttempt = new List<long>();
		private IPathValidationProvider PathValidationProvider { get; }

		/// <summary>
		/// Adds a path (file/directory) to the side-loaded transfer.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <exception cref="ArgumentNullException"><paramref name="path" /> is <see langword="null" />.</exception>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		public void AddPath(TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			CheckDisposed();

			AddPath(path, CancellationToken.None);
		}

		/// <summary>
		/// Adds a path (file/directory) to the side-loaded transfer.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="path" /> is <see langword="null" />.</exception>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		public void AddPath(TransferPath path, CancellationToken token)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			CheckDisposed();

			AddPaths(new[] { path }, token);
		}

		/// <summary>
		/// Adds transfer paths (files and / or directories) to the side-loaded transfer.
		/// </summary>
		/// <param name="paths">The transfer paths.</param>
		/// <exception cref="ArgumentNullException"><paramref name="paths" /> is <see langword="null" />.</exception>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		public void AddPaths(IEnumerable<TransferPath> paths)
		{
			if (paths == null)
			{
				throw new ArgumentNullException(nameof(paths));
			}

			CheckDisposed();

			AddPaths(paths, CancellationToken.None);
		}

		/// <summary>
		/// Adds transfer paths (files and / or directories) to the side-loaded transfer.
		/// </summary>
		/// <param name="paths">The transfer paths.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="paths" /> is <see langword="null" />.</exception>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		public void AddPaths(IEnumerable<TransferPath> paths, CancellationToken token)
		{
			if (paths == null)
			{
				throw new ArgumentNullException(nameof(paths));
			}

			CheckDisposed();

			if (CheckCanceled(token))
			{
				return;
			}

			Log.LogTransferInformation(Request, "Adding paths to the job.");
			// The top-level add resets the retry counter on success and uses the configured
			// maximum. In contrast, RetryAddPaths gets only one retry and no reset.
			AddPathsWaitAndRetry(paths, token, true, maxRetries: maxJobRetryAttempts);
		}

		public Task AddPathsAsync(SerializedBatch batch)
		{
			if (batch == null)
			{
				throw new ArgumentNullException(nameof(batch));
			}

			CheckDisposed();

			return AddPathsAsync(batch, CancellationToken.None);
		}

		public Task AddPathsAsync(SerializedBatch batch, CancellationToken token)
		{
			if (batch == null)
			{
				throw new ArgumentNullException(nameof(batch));
			}

			Log.LogTransferInformation(Request, "Adding {TotalFileCount} paths to the job from a batch number {BatchNumber}.", batch.TotalFileCount, batch.BatchNumber);
			CheckDisposed();

			if (Request is TransferRequest transferRequest)
			{
				transferRequest.BatchNumber = batch.BatchNumber;
				transferRequest.TotalBatchCount = batch.TotalBatchCount;
			}

			var deserializedBatch = JsonFileSerializer.Deserialize<SerializedPathsBatchDto>(batch.File);
			var paths = deserializedBatch.Paths
				.Select(TransferPathDto.ConvertToPath);
			return AddPathsAsync(paths, token);
		}

		/// <summary>
		/// Adds transfer paths (files and / or directories) to the side-loaded transfer.
		/// </summary>
		/// <param name="paths">The transfer paths.</param>
		/// <exception cref="ArgumentNullException"><paramref name="paths" /> is <see langword="null" />.</exception>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		public Task AddPathsAsync(IEnumerable<TransferPath> paths)
		{
			if (paths == null)
			{
				throw new ArgumentNullException(nameof(paths));
			}

			CheckDisposed();

			return AddPathsAsync(paths, CancellationToken.None);
		}

		/// <summary>
		/// Adds transfer paths (files and / or directories) to the side-loaded transfer.
		/// </summary>
		/// <param name="paths">The transfer paths.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ArgumentNullException"><paramref name="paths" /> is <see langword="null" />.</exception>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		public Task AddPathsAsync(IEnumerable<TransferPath> paths, CancellationToken token)
		{
			if (paths == null)
			{
				throw new ArgumentNullException(nameof(paths));
			}

			Log.LogTransferInformation(Request, "Adding paths to the job.");

			CheckDisposed();

			return Task.Run(() =>
			{
				return WaitAndRetryWrapperAsync(nameof(AddPathsAsync), token, () => CoreStrings.TransferJobBaseAddPathsFailureMessage, () => AddPathsHelper(paths, token), resetRetryAttempt: true, bypassHandlingCheck: false);
			}, token);
		}

		/// <summary>
		/// Changes side-loaded transfer max data rate.
		/// </summary>
		/// <param name="minRateMbps">The minimum rate (transfer speed).</param>
		/// <param name="targetRateMbps">The target data rate (transfer speed) in Mbps.</param>
		/// <returns>Returns applied transfer rate.</returns>
		public int ChangeDataRate(int minRateMbps, int targetRateMbps)
		{
			return ChangeDataRate(minRateMbps, targetRateMbps, CancellationToken.None);
		}

		/// <summary>
		/// Changes side-loaded transfer max data rate.
		/// </summary>
		/// <param name="minRateMbps">The minimum rate (transfer speed).</param>
		/// <param name="targetRateMbps">The target data rate (transfer speed) in Mbps.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>Returns applied transfer rate.</returns>
		public int ChangeDataRate(int minRateMbps, int targetRateMbps, CancellationToken token)
		{
			return ChangeDataRate(minRateMbps, targetRateMbps, token, true);
		}

		/// <summary>
		/// Throttling changes targetRateMbps before anything else. The returned value is the rate
		/// after throttling, or the last applied rate when disposed. On a canceled token it returns
		/// the requested value, which has not been applied.
		/// </summary>
		private int ChangeDataRate(int minRateMbps, int targetRateMbps, CancellationToken token, bool resetRetryAttempt)
		{
			ValidateDataRateParameters(minRateMbps, ref targetRateMbps);

			if (CheckDisposed(false))
			{
				Log.LogWarning(CoreStrings.CantChangeDataRateOnDisposedError);
				return ChangedTargetDataRateMbps;
			}

			if (CheckCanceled(token))
			{
				return targetRateMbps;
			}

			WaitAndRetryWrapper(nameof(ChangeDataRate), token, () => CoreStrings.TransferJobChangeDataRateFailureLogMessage, () =>
			{
				OnChangeDataRate(minRateMbps, targetRateMbps, token);
				// The stored rates change only after OnChangeDataRate succeeds, so a failed change
				// keeps the previous values.
				ChangedMinDataRateMbps = minRateMbps;
				ChangedTargetDataRateMbps = targetRateMbps;
			}, resetRetryAttempt);

			return ChangedTargetDataRateMbps;
		}

		/// <summary>
		/// Changes side-loaded transfer max data rate.
		/// </summary>
		/// <param name="minRateMbps">The minimum rate (transfer speed).</param>
		/// <param name="targetRateMbps">The target data rate (transfer speed) in Mbps.</param>
		/// <returns>Returns async task with the operation result (final rate in Mbps).</returns>
		public Task<int> ChangeDataRateAsync(int minRateMbps, int targetRateMbps)
		{
			return ChangeDataRateAsync(minRateMbps, targetRateMbps, CancellationToken.None);
		}

		/// <summary>
		/// Changes side-loaded transfer max data rate.
		/// </summary>
		/// <param name="minRateMbps">The minimum rate (transfer speed).</param>
		/// <param name="targetRateMbps">The target data rate (transfer speed) in Mbps.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>Returns async task with the operation result (final rate in Mbps).</returns>
		public Task<int> ChangeDataRateAsync(int minRateMbps, int targetRateMbps, CancellationToken token)
		{
			// Validation runs on the calling thread, so invalid rates throw right away and not
			// inside the returned task.
			ValidateDataRateParameters(minRateMbps, ref targetRateMbps);

			return Task.Run(async () =>
			{
				if (CheckDisposed(false))
				{
					Log.LogWarning(CoreStrings.CantChangeDataRateOnDisposedError);
				}
				else
				{
					await WaitAndRetryWrapperAsync(nameof(ChangeDataRateAsync), token, () => CoreStrings.TransferJobChangeDataRateFailureLogMessage, () =>
					{
						OnChangeDataRate(minRateMbps, targetRateMbps, token);
						ChangedMinDataRateMbps = minRateMbps;
						ChangedTargetDataRateMbps = targetRateMbps;
					}, resetRetryAttempt: true, bypassHandlingCheck: false);
				}

				return ChangedTargetDataRateMbps;
			}, token);
		}

		/// <summary>
		/// Gets the side-loaded transfer results asynchronously.
		/// </summary>
		/// <returns>The async task containing <see cref="ITransferResult" />.</returns>
		public Task<ITransferResult> CompleteAsync()
		{
			return CompleteAsync(TransferConstants.DefaultWaitTimeout, CancellationToken.None);
		}

		/// <summary>
		/// Gets the side-loaded transfer results asynchronously.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The async task containing <see cref="ITransferResult" />.</returns>
		public Task<ITransferResult> CompleteAsync(CancellationToken token)
		{
			return CompleteAsync(TransferConstants.DefaultWaitTimeout, token);
		}

		/// <summary>
		/// Gets the side-loaded transfer results asynchronously.
		/// </summary>
		/// <param name="timeout">The time to wait for the side-loaded transfer to complete e.g. 5 seconds or 5 minutes.</param>
		/// <returns>The async task containing <see cref="ITransferResult" />.</returns>
		public Task<ITransferResult> CompleteAsync(TimeSpan timeout)
		{
			return CompleteAsync(timeout, CancellationToken.None);
		}

		/// <summary>
		/// Gets the side-loaded transfer results asynchronously.
		/// </summary>
		/// <param name="timeout">The time to wait for the side-loaded transfer to complete e.g. 5 seconds or 5 minutes.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The async task containing <see cref="ITransferResult" />.</returns>
		public Task<ITransferResult> CompleteAsync(TimeSpan timeout, CancellationToken token)
		{
			CheckDisposed();

			// A token that is already canceled returns a Canceled result at once, without calling
			// ValidateWait, so it works in any status.
			if (CheckCanceled(token))
			{
				return Task.FromResult<ITransferResult>(new TransferResult
				{
					Configuration = Configuration,
					MinDataRateMbps = ChangedMinDataRateMbps,
					Request = Request,
					Status = TransferStatus.Canceled,
					TargetDataRateMbps = ChangedTargetDataRateMbps
				});
			}

			// CompleteAsync is allowed only after StartAsync has left NotStarted, and never after
			// the job has ended.
			ValidateWait();

			Log.LogTransferInformation(Request, "Preparing to start the transfer job...", Request.ClientRequestId);
			// resetRetryAttempt is false so that the job-wide retry counter keeps growing across
			// completion retries and feeds RetryWaitPeriod and the retry published in
			// HandlePolicyJobException. localRetryCount is passed in so HandleTransferStatus can
			// compare it with the maximum.
			return Task.Run(() => WaitAndRetryWrapperAsync(nameof(CompleteAsync), token, () => CoreStrings.TransferJobBaseCompleteAsyncFailureMessage, (localRetryCount) =>
			{
				try
				{
					ITransferResult result = OnWaitJobCompletion(timeout, token);

					if (result is TransferResult transferResult)
					{
						UpdateReadOnlyProperties(transferResult);
					}

					ITransferStatistics jobStatistics = JobService.CalculateStatistics();
					Log.LogStatistics(jobStatistics);

					HandleTransferStatus(token, result, localRetryCount);

					return result;
				}
				catch (OperationCanceledException ex)
				{
					var result = new TransferResult
					{
						Configuration = Configuration,
						MinDataRateMbps = ChangedMinDataRateMbps,
						Request = Request,
						Status = TransferStatus.Canceled,
						TargetDataRateMbps = ChangedTargetDataRateMbps
					};
					SetTransferResult(result, new BindingList<ITransferIssue>(), token);
					Log.LogTransferError(ex, Request, CoreStrings.TransferJobCancelMessage);
					LogWhenTransferFinished(result, token);
					return result;
				}
			}, resetRetryAttempt: false, bypassHandlingCheck: false));
		}

		private void HandleTransferStatus(CancellationToken token, ITransferResult result, int localRetryCount)
		{
			switch (result.Status)
			{
				case TransferStatus.Canceled:
					Status = TransferJobStatus.Canceled;
					Log.LogTransferInformation(Request, CoreStrings.TransferJobCancelMessage);
					Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.Canceled);
					LogWhenTransferFinished(result, token);
					break;
				case TransferStatus.Successful:
					Status = TransferJobStatus.Successful;
					Log.LogTransferInformation(Request, CoreStrings.TransferJobSuccessMessage);
					Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.Ended);
					LogWhenTransferFinished(result, token);
					break;
				case TransferStatus.Fatal:
					Status = TransferJobStatus.Fatal;
					Log.LogTransferError(Request, CoreStrings.TransferJobFatalErrorErrorMessage);
					Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.Ended);
					LogWhenTransferFinished(result, token);
					break;
				default:
					// This branch covers every status other than Canceled, Successful or Fatal.
					// Whether the job is retried depends only on whether retryable paths are still
					// queued.
					IReadOnlyCollection<TransferPath> retryablePaths = JobService.GetRetryableRequestTransferPaths();
					if (retryablePaths.Count > 0)
					{
						if (localRetryCount == maxJobRetryAttempts)
						{
							Status = TransferJobStatus.Failed;
							Log.LogTransferError(Request, CoreStrings.TransferJobFailedRetryErrorMessage);

							Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.EndedMaxRetry);
							LogWhenTransferFinished(result, token);
						}
						else
						{
							// ready to retry the job
							Log.LogTransferWarning(Request, "Job is about to be retried ({retryablePathsCount} paths). Transfer status: {JobStatus}.", retryablePaths.Count, result.Status);
							// This throw is the signal that makes the enclosing CompleteAsync
							// wrapper retry the job, using the policy in CreateRetryPolicy. Once
							// localRetryCount equals maxJobRetryAttempts the job ends as Failed
							// with EndedMaxRetry instead. For example, with a maximum of 3 the job
							// is tried up to 4 times: once, then 3 retries.
							throw new InvalidOperationException(CoreStrings.TransferJobCompleteFailedExceptionMessage);
						}
					}
					else
					{
						Status = TransferJobStatus.Failed;
						Log.LogTransferError(Request, CoreStrings.TransferJobFailedWaitingErrorMessage);
						Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.Ended);
						LogWhenTransferFinished(result, token);
					}

					break;
			}
		}

		private void UpdateReadOnlyProperties(TransferResult transferResult)
		{
			transferResult.MinDataRateMbps = ChangedMinDataRateMbps;
			transferResult.TargetDataRateMbps = ChangedTargetDataRateMbps;

			if (transferResult.Configuration == null)
			{
				transferResult.Configuration = Configuration;
			}

			if (transferResult.Request == null)
			{
				transferResult.Request = Request;
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Starts the side-loaded transfer asynchronously.
		/// </summary>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		/// <exception cref="TransferException">The client encountered a transfer error.</exception>
		public Task StartAsync()
		{
			return StartAsync(CancellationToken.None);
		}

		/// <summary>
		/// Starts the side-loaded transfer asynchronously.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		/// <exception cref="TransferException">The client encountered a transfer error.</exception>
		public Task StartAsync(CancellationToken token)
		{
			return StartAsync(DefaultJobStartTime, token);
		}

		/// <summary>
		/// Starts the side-loaded transfer asynchronously.
		/// </summary>
		/// <param name="timeout">The maximum amount of time for the side-loaded transfer to start - typically 1 to 10 minutes.</param>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		/// <exception cref="TransferException">The client encountered a transfer error.</exception>
		public Task StartAsync(TimeSpan timeout)
		{
			return StartAsync(timeout, CancellationToken.None);
		}

		/// <summary>
		/// Starts the side-loaded transfer asynchronously.
		/// </summary>
		/// <param name="timeout">The maximum amount of time for the side-loaded transfer to start - typically 1 to 10 minutes.</param>
		/// <param name="token">The cancellation token.</param>
		/// <exception cref="ObjectDisposedException">The <see cref="ITransferJob" /> has been disposed of.</exception>
		/// <exception cref="TransferException">The client encountered a transfer error.</exception>
		public Task StartAsync(TimeSpan timeout, CancellationToken token)
		{
			CheckDisposed();

			if (CheckCanceled(token))
			{
				return Task.CompletedTask;
			}

			// Configured rates are throttled to the allowed maximum before they are validated, so
			// a value that is too high is lowered rather than rejected.
			TargetRateThrottler.ThrottleToMaxAllowedValue(Configuration);
			TargetRateValidator.Validate(Configuration);

			ValidateStart();
			InitializePathResolvers();

			Status = TransferJobStatus.Created;
			Log.LogTransferInformation(Request, "Transfer job is starting...");

			// The context is cleared before Started is published, so a restarted job does not
			// report events left over from an earlier run.
			Request.Context?.Clear();
			Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.Started);

			// Ids are only assigned when missing, so ids supplied by the caller stay the same for
			// the whole job.
			if (Request.ClientRequestId == null)
			{
				Request.ClientRequestId = Guid.NewGuid();
			}

			if (Request.JobId == null)
			{
				Request.JobId = Guid.NewGuid();
			}

			// CancellationToken.None is passed to the policy, so canceling the token does not stop
			// the start retries or trigger TryCancelJob. The token is seen only by OnJobStarted
			// and by the status check that follows.
			return Task.Run(() => WaitAndRetryWrapperAsync(nameof(StartAsync), CancellationToken.None, () => CoreStrings.TransferJobBaseAddPathsFailureMessage, () =>
			{
				OnJobStarted(timeout, token);

				Status = token.IsCancellationRequested ? TransferJobStatus.Canceled : TransferJobStatus.Running;
				Log.LogTransferInformation(Request, "Successfully started the transfer job.");
			}, resetRetryAttempt: true, bypassHandlingCheck: true));
		}

		public PathValidationResult ValidatePath(TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			// CheckDisposed comes after provider validation, so a disposed job still validates
			// paths and publishes issues for invalid ones, but throws for valid ones.
			PathValidationResult result = PathValidationProvider.Validate(path);
			if (result.IsOk)
			{
				CheckDisposed();

				if (path.Direction == TransferDirection.Upload && validateSourcePaths)
				{
					AssignPathAttributes(path);
				}
			}
			else
			{
				Log.LogError(result.ErrorMessage);
				Request.Context?.PublishTransferPathIssue(Request, result.CreateTransferIssue());
			}

			return result;
		}

		/// <summary>
		/// When in retry mode, the Batch Monitor Worker periodically retrieves the different status of a batch, and adds
		/// in a pool of retryable Errors Or Files With Errors transfer paths that can be retried.
		/// </summary>
		/// <param name="token">Token to cancel the transfer if needed.</param>
		protected virtual void RetryAddPaths(CancellationToken token)
		{
			IReadOnlyCollection<TransferPath> paths = JobService.GetRetryableRequestTransferPaths();

			if (paths.Any(x => string.IsNullOrEmpty(x.TargetPath)))
			{
				Log.LogTransferWarning(Request, "Adding transfer paths on retry scenario with no target specified.");
			}

			// remove all retryable paths and then add back (as retried) only the ones 
			// that we need, but note that we cannot do this in the body of the loop since it
			// changes the retryable paths enumeration up top.
			JobService.RemoveRetryableTransferPaths(paths);

			AddPathsWaitAndRetry(paths, token, false, 1);
		}

		protected IRemotePathResolver CreatePathResolver(bool source)
		{
			return OnCreatePathResolver(source);
		}

		/// <summary>
		/// Called by <see cref="TransferJobBase" /> to dispose this instance.
		/// </summary>
		/// <param name="disposing"><see langword="true" /> to release both managed and unmanaged resources; <see langword="false" /> to release only unmanaged resources.</param>
		protected virtual void Dispose(bool disposing)
		{
			// Disposal is idempotent. The job is canceled with isDisposing true, which keeps
			// Status and skips publishing Canceled. JobService and Request are nulled in the
			// finally block even when canceling fails. After this, members that read Request or
			// JobService will throw.
			if (disposed)
			{
				return;
			}

			if (disposing)
			{
				try
				{
					TryCancelJob(true);
				}
				catch (Exception e)
				{
					Log.LogWarning(e, "Failed to cancel the job within a Dispose block.");
				}
				finally
				{
					JobService?.Clear();
					JobService = null;
					Request = null;
					GC.Collect();
				}
			}

			disposed = true;
		}

		/// <summary>
		/// Called to change the data rate of the running transfer.
		/// </summary>
		/// <param name="minRateMbps">The minimum rate (transfer speed).</param>
		/// <param name="targetRateMbps">The target data rate (transfer speed) in Mbps.</param>
		/// <param name="token">The cancellation token.</param>
		protected abstract void OnChangeDataRate(int minRateMbps, int targetRateMbps, CancellationToken token);

		/// <summary>
		/// Called when the transfer job is retried.
		/// </summary>
		/// <param name="timeout">The time to wait for the retry.</param>
		/// <param name="token">The cancellation token.</param>
		protected abstract void OnJobRetry(TimeSpan timeout, CancellationToken token);

		/// <summary>
		/// Called to start the transfer job.
		/// </summary>
		/// <param name="timeout">The maximum amount of time for the transfer to start.</param>
		/// <param name="token">The cancellation token.</param>
		protected abstract void OnJobStarted(TimeSpan timeout, CancellationToken token);

		/// <summary>
		/// Called after a path has been added to the transfer job.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <param name="token">The cancellation token.</param>
		protected abstract void OnPathAdded(TransferPath path, CancellationToken token);

		/// <summary>
		/// Called to wait for the transfer job to complete.
		/// </summary>
		/// <param name="timeout">The time to wait for the transfer to complete.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The <see cref="ITransferResult" /> instance.</returns>
		protected abstract ITransferResult OnWaitJobCompletion(TimeSpan timeout, CancellationToken token);

		protected virtual IRemotePathResolver OnCreatePathResolver(bool source)
		{
			return null;
		}

		protected virtual void OnJobCanceled(bool isDisposing)
		{
			// The flag is recorded before the status check, so derived classes can tell a disposal
			// cancel from a user cancel.
			IsCancelationFromDisposal = isDisposing;
			if (!isDisposing)
			{
				Status = TransferJobStatus.Canceled;
				Request.Context?.PublishTransferRequest(Request, TransferRequestStatus.Canceled);
			}
		}

		protected void SetTransferResult(TransferResult result, IReadOnlyCollection<ITransferIssue> issues, CancellationToken token)
		{
			if (result == null)
			{
				throw new ArgumentNullException(nameof(result));
			}

			if (issues == null)
			{
				throw new ArgumentNullException(nameof(issues));
			}

			ITransferStatistics jobStatistics = JobService.CalculateStatistics();

			result.EndTime = jobStatistics.EndTime;
			result.RetryCount = jobStatistics.RetryAttempt;
			result.StartTime = jobStatistics.StartTime;
			result.TotalRequestedFilesPerAttempt = totalRequestFilesPerAttempt;
			result.TotalRequestedBytesPerAttempt = totalRequestBytesPerAttempt;
			result.TotalFailedFiles = jobStatistics.TotalFailedFiles;
			result.TotalFatalErrors = jobStatistics.TotalFatalErrors;
			result.TotalFilesNotFound = jobStatistics.TotalFilesNotFound;
			result.TotalFilePermissionErrors = jobStatistics.TotalFilePermissionsErrors;
			result.TotalBadPathErrors = jobStatistics.TotalBadPathErrors;
			result.TotalSkippedFiles = jobStatistics.TotalSkippedFiles;
			result.TotalTransferredBytes = jobStatistics.TotalTransferredBytes;
			result.TotalTransferredFiles = jobStatistics.TotalTransferredFiles;
			// A canceled token takes priority over the status that JobService works out.
			result.Status = token.IsCancellationRequested ? TransferStatus.Canceled : JobService.CalculateTransferStatus();
			result.RegisterIssues(issues);
			result.RegisterStatistics(jobStatistics);
		}

		/// <summary>
		/// Canceled and Running jobs may be started again. Only jobs that ended as Successful,
		/// Failed or Fatal are rejected.
		/// </summary>
		protected virtual void ValidateStart()
		{
			switch (Status)
			{
				case TransferJobStatus.Successful:
				case TransferJobStatus.Failed:
				case TransferJobStatus.Fatal:
					throw new InvalidOperationException(CoreStrings.StartAlreadyCompletedMessage);
				case TransferJobStatus.NotStarted:
				case TransferJobStatus.Created:
				case TransferJobStatus.Running:
				case TransferJobStatus.RetryPending:
				case TransferJobStatus.Retrying:
				case TransferJobStatus.Canceled:
					break;
				default:
					throw new InvalidOperationException(CoreStrings.InitializeUnexpectedStateMessage);
			}
		}

		protected virtual void ValidateWait()
		{
			switch (Status)
			{
				case TransferJobStatus.NotStarted:
					throw new InvalidOperationException(CoreStrings.WaitNotStartedMessage);
				case TransferJobStatus.Successful:
					throw new InvalidOperationException(CoreStrings.WaitAlreadyCompletedMessage);
				case TransferJobStatus.Failed:
				case TransferJobStatus.Fatal:
					throw new InvalidOperationException(CoreStrings.WaitAlreadyFailedMessage);
				case TransferJobStatus.Running:
				case TransferJobStatus.RetryPending:
				case TransferJobStatus.Retrying:
				case TransferJobStatus.Canceled:
					break;
				default:
					throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, CoreStrings.WaitUnexpectedStateMessage, Status));
			}
		}

		private static PolicyBuilder CreateRetryPolicy()
		{
			// Only non-fatal TransferExceptions and InvalidOperationExceptions are retried.
			// HandleTransferStatus throws an InvalidOperationException on purpose to force a job
			// retry. Fatal TransferExceptions, ArgumentExceptions from path checks and
			// cancellation are not retried, so they reach the caller at once.
			return Policy.Handle<TransferException>(e => !e.Fatal).Or<InvalidOperationException>();
		}

		private void ValidateDataRateParameters(int minRateMbps, ref int targetRateMbps)
		{
			targetRateMbps = TargetRateThrottler.ThrottleToMaxAllowedValue(targetRateMbps);
			TargetRateValidator.Validate(minRateMbps, targetRateMbps);
		}

		private void InitializePathResolvers()
		{
			// A resolver supplied with the request takes precedence. Otherwise the derived class
			// may create one, and the base implementation returns null, which means no resolution.
			SourcePathResolver = Request.SourcePathResolver ?? CreatePathResolver(true);
			TargetPathResolver = Request.TargetPathResolver ?? CreatePathResolver(false);
		}

		private bool CheckDisposed(bool shouldThrow = true)
		{
			if (!disposed)
			{
				return false;
			}

			if (shouldThrow)
			{
				throw new ObjectDisposedException(CoreStrings.ObjectDisposedExceptionMessage);
			}

			return true;
		}

		/// <summary>
		/// Returns true when the token is canceled or the job is already Canceled, and calls
		/// OnJobCanceled as a side effect. BypassCancelCheck turns off both the check and that side
		/// effect.
		/// </summary>
		private bool CheckCanceled(CancellationToken token)
		{
			if (!BypassCancelCheck && (token.IsCancellationRequested || Status == TransferJobStatus.Canceled))
			{
				TryCancelJob(false);

				return true;
			}

			return false;
		}

		/// <summary>
		/// A path that exists as a file is always set to File. Directory attributes are worked out
		/// only when the caller has not already set the Directory flag. A path that exists as
		/// neither throws an ArgumentException that is not retried, and only the log records which
		/// path it was.
		/// </summary>
		private void AssignPathAttributes(TransferPath path)
		{
			if (FileSystemService.FileExists(path.SourcePath))
			{
				path.PathAttributes = TransferPathAttributes.File;
			}
			else if (FileSystemService.DirectoryExists(path.SourcePath))
			{
				if (!path.PathAttributes.HasFlag(TransferPathAttributes.Directory))
				{
					path.PathAttributes = TransferPathAttributes.Directory;

					if (FileSystemService.IsDirectoryEmpty(path.SourcePath))
					{
						path.PathAttributes |= TransferPathAttributes.Empty;
					}
				}
			}
			else
			{
				Log.LogError(CoreStrings.SourcePathNotFoundArgumentExceptionMessage, path.SourcePath, LogRedaction.OnPositions(0));
				throw new ArgumentException("Source path not found - check logs for more details.", nameof(path));
			}

			path.ValidateAttributes();
		}

		/// <summary>
		/// Runs at the start of every attempt, but does real work only from the second attempt on
		/// (localRetryCount &gt; 0). It does nothing while the job is already Retrying or Running,
		/// so two wrappers that fail at the same moment do not both call OnJobRetry. Status is
		/// always set back to Running in the finally block, even when OnJobRetry throws, so the
		/// next failure can trigger another retry.
		/// </summary>
		private void HandlePolicyJobRetry(int localRetryCount, CancellationToken token)
		{
			lock (SyncRoot)
			{
				if (localRetryCount <= 0 || Status == TransferJobStatus.Retrying || Status == TransferJobStatus.Running)
				{
					return;
				}

				Status = TransferJobStatus.Retrying;

				try
				{
					// The rates are saved and then zeroed before OnJobRetry, because the restarted
					// transfer begins without the earlier rate change. Only a rate that really was
					// changed (min or target above zero) is applied again afterwards.
					int minDataRateMbps = ChangedMinDataRateMbps;
					int targetDataRateMbps = ChangedTargetDataRateMbps;
					ChangedMinDataRateMbps = default;
					ChangedTargetDataRateMbps = default;

					OnJobRetry(TransferConstants.DefaultWaitTimeout, token);

					// restart the transfer with the last state of the data rate once the transfer job retry has completed.
					if (minDataRateMbps > 0 || targetDataRateMbps > 0)
					{
						// This passes resetRetryAttempt false, so re-applying the rate inside a
						// job retry does not clear the job's retry attempt counter. It runs while
						// SyncRoot is held, and the lock can be taken again because Monitor locks
						// are re-entrant on the same thread.
						ChangeDataRate(minDataRateMbps, targetDataRateMbps, token, false);
					}
				}
				finally
				{
					Status = TransferJobStatus.Running;
				}
			}
		}

		/// <summary>
		/// This is the Polly onRetry callback and runs before the wait-and-retry delay. The
		/// retryingJob argument is false at every call site here, so statistics are always saved,
		/// the attempt counter is incremented and the retry is published. Clearing the context with
		/// stopSubscriber true stops the subscriber before the next attempt clears and publishes
		/// again.
		/// </summary>
		private void HandlePolicyJobException(int maxAttempts, bool retryingJob)
		{
			lock (SyncRoot)
			{
				Status = TransferJobStatus.RetryPending;

				if (!retryingJob)
				{
					JobService.SaveStatistics();
					JobService.IncrementRetryAttempt();
					Request.Context?.PublishTransferJobRetry(Request, JobService.Statistics.RetryAttempt, maxAttempts);
				}

				Request.Context?.Clear(stopSubscriber: true);
			}
		}

		/// <summary>
		/// Only the local side is made absolute, which is the target for downloads and the source
		/// for uploads. The remote side goes through the resolver when one exists. The resolvers
		/// are set up in StartAsync, so paths added earlier keep their remote paths unresolved.
		/// </summary>
		private void ResolvePath(TransferPath path)
		{
			if (path.Direction == TransferDirection.Download)
			{
				// if the target path is a relative path, we need to resolve it so that it is an absolute path.
				if (!(FileSystemService.IsPathRooted(path.TargetPath)))
				{
					path.TargetPath = FileSystemService.GetFullPath(path.TargetPath);
				}

				if (SourcePathResolver != null)
				{
					path.SourcePath = SourcePathResolver.ResolvePath(path.SourcePath);
				}
			}

			if (path.Direction == TransferDirection.Upload)
			{
				if (!(FileSystemService.IsPathRooted(path.SourcePath)))
				{
					path.SourcePath = FileSystemService.GetFullPath(path.SourcePath);
				}

				if (TargetPathResolver != null)
				{
					path.TargetPath = TargetPathResolver.ResolvePath(path.TargetPath);
				}
			}
		}

		/// <summary>
		/// A path with no direction takes the request's direction. A missing source throws
		/// ArgumentException, which is not retried. A target that is empty on both the path and the
		/// request throws a non-fatal TransferException, which the policy does retry.
		/// </summary>
		private void PreparePath(TransferPath path)
		{
			if (path.Direction == TransferDirection.None)
			{
				path.Direction = Request.Direction;
			}

			if (string.IsNullOrEmpty(path.SourcePath))
			{
				Log.LogTransferError(Request, "Malformed transfer request: {request}", Request);
				throw new ArgumentException(CoreStrings.SourcePathArgumentExceptionMessage, nameof(path));
			}

			if (string.IsNullOrEmpty(path.TargetPath))
			{
				path.TargetPath = Request.TargetPath;
				if (string.IsNullOrEmpty(path.TargetPath))
				{
					Log.LogTransferError(Request, "Malformed transfer request: {request}", Request);
					throw new TransferException(CoreStrings.TargetPathArgumentExceptionMessage);
				}
			}
		}

		/// <summary>
		/// The loop is lazy, so paths from a batch are deserialized and converted while it runs. A
		/// path that fails ValidatePath is skipped without being counted. It gets no exception
		/// here, only the issue that ValidatePath publishes. Each call appends one entry per list,
		/// including on a retry attempt. For example, 3 valid paths of 10, 20 and 30 bytes add 3
		/// and 60.
		/// </summary>
		private void AddPathsHelper(IEnumerable<TransferPath> paths, CancellationToken token)
		{
			long totalFiles = 0;
			long totalBytes = 0;

			foreach (TransferPath path in paths)
			{
				token.ThrowIfCancellationRequested();

				// The order matters. PreparePath fills in the direction and target before
				// validation needs them, and ResolvePath runs after validation, so the paths are
				// checked in the form the caller gave them.
				PreparePath(path);
				PathValidationResult validatePath = ValidatePath(path);
				if (validatePath.IsOk)
				{
					ResolvePath(path);

					JobService.Save(path);
					OnPathAdded(path, token);

					totalFiles++;
					// A directory path adds its Bytes value as it is. This count does not walk the
					// directory.
					totalBytes += path.Bytes;
				}
			}

			totalRequestFilesPerAttempt.Add(totalFiles);
			totalRequestBytesPerAttempt.Add(totalBytes);
		}

		private void AddPathsWaitAndRetry(IEnumerable<TransferPath> paths, CancellationToken token, bool resetRetryAttempt, int maxRetries)
		{
			WaitAndRetryWrapper(nameof(AddPathsWaitAndRetry), token, () => CoreStrings.TransferJobBaseAddPathsFailureMessage, () => AddPathsHelper(paths, token), resetRetryAttempt, maxRetries);
		}

		/// <summary>
		/// Errors from OnJobCanceled are logged and swallowed so that cancellation and disposal can
		/// go on. Only fatal exceptions are rethrown.
		/// </summary>
		private void TryCancelJob(bool isDisposing)
		{
			try
			{
				OnJobCanceled(isDisposing);
			}
			catch (Exception e)
			{
				Log.LogTransferWarning(e, Request, "An attempt to cancel the job failed.");
				if (e.IsFatalException())
				{
					throw;
				}
			}
		}

		private void WaitAndRetryWrapper(string caller, CancellationToken token, Func<string> onException, Action onExecute, bool resetRetryAttempt)
		{
			WaitAndRetryWrapper(caller, token, onException, onExecute, resetRetryAttempt, maxJobRetryAttempts);
		}

		private void WaitAndRetryWrapper(string caller, CancellationToken token, Func<string> onException, Action onExecute, bool resetRetryAttempt, int maxRetries)
		{
			WaitAndRetryWrapper<int>(caller, token, onException, () =>
			{
				onExecute();
				return 0;
			}, resetRetryAttempt, maxRetries);
		}

		/// <summary>
		/// Runs onExecute under a Polly wait-and-retry policy. It makes up to maxRetryAttempts + 1
		/// attempts, with delays from the request's retry strategy, or exponential back-off when
		/// none is set. localRetryCount is captured by both lambdas, so it counts the failures so
		/// far in this call. It is separate from the job-wide RetryAttempt that JobService keeps.
		/// </summary>
		private void WaitAndRetryWrapper<T>(string caller, CancellationToken token, Func<string> onException, Func<T> onExecute, bool resetRetryAttempt, int maxRetryAttempts)
		{
			int localRetryCount = 0;
			IRetryStrategy retryStrategy = Request.RetryStrategy ?? RetryStrategies.CreateExpBackoffStrategy();
			PolicyBuilder policyBuilder = CreateRetryPolicy();

			try
			{
				policyBuilder.WaitAndRetry(maxRetryAttempts, retryStrategy.Calculation, (exception, timespan, context) =>
				{
					localRetryCount++;

					Log.LogTransferError(exception, Request, "Retry - " + caller + " - {Timespan} - " + onException() + ".", timespan);
					HandlePolicyJobException(maxRetryAttempts, retryingJob: false);
				}).Execute(ct =>
				{
					token.ThrowIfCancellationRequested();
					HandlePolicyJobRetry(localRetryCount, token);
					onExecute();

					// Resetting only after onExecute succeeds means a successful operation clears
					// the job-wide retry attempt, while a failure leaves it raised for the next
					// RetryWaitPeriod.
					if (resetRetryAttempt)
					{
						JobService.ResetRetryAttempt();
					}
				}, token);
			}
			catch (OperationCanceledException ex)
			{
				Log.LogInformation(ex, "The transfer job has been canceled.");
				throw;
			}
			catch (TransferException ex)
			{
				if (ex.Fatal)
				{
					Log.LogFatal(ex, "The transfer job has failed.");
				}
				else
				{
					Log.LogError(ex, "The transfer job has failed.");
				}

				throw;
			}
			finally
			{
				// Runs on success, on failure and on cancellation, so a canceled token always
				// notifies the derived class, even when the cancellation surfaced as another
				// exception.
				if (token.IsCancellationRequested)
				{
					TryCancelJob(false);
				}
			}
		}

		private Task WaitAndRetryWrapperAsync(string caller, CancellationToken token, Func<string> onException, Action onExecute, bool resetRetryAttempt, bool bypassHandlingCheck)
		{
			return WaitAndRetryWrapperAsync<int>(caller, token, onException, (localRetryCount) =>
			{
				onExecute();
				return 0;
			}, resetRetryAttempt, bypassHandlingCheck);
		}

		/// <summary>
		/// Uses maxJobRetryAttempts from configuration, not a caller-supplied maximum. The delegate
		/// returns a completed Task, so each attempt runs synchronously on the Task.Run thread. The
		/// try/catch here sees only exceptions thrown before the returned task is created. Failures
		/// inside the policy surface through that task instead.
		/// </summary>
		private Task<T> WaitAndRetryWrapperAsync<T>(string caller, CancellationToken token, Func<string> onException, Func<int, T> onExecute, bool resetRetryAttempt, bool bypassHandlingCheck)
		{
			int localRetryCount = 0;
			IRetryStrategy retryStrategy = Request.RetryStrategy ?? RetryStrategies.CreateExpBackoffStrategy();
			PolicyBuilder policyBuilder = CreateRetryPolicy();

			try
			{
				return policyBuilder.WaitAndRetryAsync(maxJobRetryAttempts, retryStrategy.Calculation, (exception, timespan, retryCount, context) =>
				{
					localRetryCount++;

					Log.LogTransferError(exception, Request, $"Retry number:  - {caller} - {localRetryCount} - {timespan} - {onException()}.");

					// When bypassHandlingCheck is true (StartAsync), failures do not move the job
					// to RetryPending and attempts do not call OnJobRetry. A failed start is
					// simply run again through OnJobStarted.
					if (!bypassHandlingCheck)
					{
						HandlePolicyJobException(maxJobRetryAttempts, retryingJob: false);
					}
				}).ExecuteAsync(ct =>
				{
					token.ThrowIfCancellationRequested();

					if (!bypassHandlingCheck)
					{
						HandlePolicyJobRetry(localRetryCount, token);
					}

					var output = onExecute(localRetryCount);

					if (resetRetryAttempt)
					{
						JobService.ResetRetryAttempt();
					}

					return Task.FromResult(output);
				}, token);
			}
			catch (OperationCanceledException ex)
			{
				Log.LogInformation(ex, "The transfer job has been canceled.");
				throw;
			}
			catch (TransferException ex)
			{
				if (ex.Fatal)
				{
					Log.LogFatal(ex, "The transfer job has failed.");
				}
				else
				{
					Log.LogError(ex, "The transfer job has failed.");
				}

				throw;
			}
			finally
			{
				if (token.IsCancellationRequested)
				{
					TryCancelJob(false);
				}
			}
		}

		private void LogWhenTransferFinished(ITransferResult result, CancellationToken token)
		{
			LogLocalDriveInformation();
			LogIfLegacyWebApiIsUsed(result);
			LogTransferReportMessage(result);
			SubmitTransferResultMetrics(result, token);
		}

		private void LogIfLegacyWebApiIsUsed(ITransferResult transferResult)
		{
			if (transferResult.Configuration.UseLegacyWebApi)
			{
				Log.LogTransferWarning(transferResult.Request, $"Transfer performed with TAPI configured to use legacy WebAPI communication mode with Relativity REST services. ");
			}
		}

		private void LogLocalDriveInformation()
		{
			foreach (DriveStatistics drive in DriveStatisticsRepository.GetAllDrives())
			{
				Log.LogTransferInformation(Request, CoreStrings.LocalDriveInformation, drive.Name, drive.DriveType, drive.TotalFreePercent, drive.TotalFreeSpace, drive.ErrorMessage);
			}
		}

		private void LogTransferReportMessage(ITransferResult result)
		{
			if (result.Status == TransferStatus.Failed || result.Status == TransferStatus.Fatal)
			{
				Log.LogTransferError(result.Request, TransferReportBuilder.GetTransferReportMessage(result));
			}
			else
			{
				Log.LogTransferInformation(result.Request, TransferReportBuilder.GetTransferReportMessage(result));
			}
		}

		/// <summary>
		/// The metrics call blocks until it completes. Cancellation propagates, and every other
		/// non-fatal failure is only logged, so a metrics outage never changes the job result.
		/// </summary>
		private void SubmitTransferResultMetrics(ITransferResult result, CancellationToken token)
		{
			if (!Request.SubmitApmMetrics)
			{
				return;
			}

			try
			{
				ServiceFactory.CreateApmMetricsService().SubmitTransferResultMetricsAsync(result, token).ConfigureAwait(false).GetAwaiter().GetResult();
			}
			catch (TaskCanceledException)
			{
				throw;
			}
			catch (Exception e)
			{
				if (e.IsFatalException())
				{
					throw;
				}

				Log.LogWarning(e, "Failed waiting for the job APM metrics to complete.");
			}
		}
	}
}
