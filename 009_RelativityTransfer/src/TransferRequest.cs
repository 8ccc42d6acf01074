using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Relativity.Transfer.Dto;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	///     Represents a transfer request submitted to the agent service.
	/// </summary>
	public sealed class TransferRequest : ITransferRequest
	{
		/// <summary>
		/// The single backing list for Paths; every AddPath, AddPaths and Clear call changes this
		/// one instance.
		/// </summary>
		private readonly List<TransferPath> requestPaths = new List<TransferPath>(); 


		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequest" /> class.
		/// </summary>
		public TransferRequest()
			: this(TransferDirection.Upload, null, null, null)
		{
		}

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequest" /> class.
		/// </summary>
		/// <param name="direction">
		///     The direction files should be transferred. Supported values are
		///     <see cref="TransferDirection.Download" /> or <see cref="TransferDirection.Upload" />.
		/// </param>
		/// <param name="paths">The paths to be transferred.</param>
		/// <param name="targetPath">The target path.</param>
		/// <param name="context">The transfer context.</param>
		public TransferRequest(TransferDirection direction, IEnumerable<TransferPath> paths, string targetPath, TransferContext context)
		{
			// Defaults for a request built without a configuration: upload direction when none is
			// given, a fresh ClientRequestId, and exponential back-off retries.
			Application = null;
			BatchNumber = 0; // optional
			ClientRequestId = Guid.NewGuid();
			Context = context;
			Direction = direction;
			// Paths are added only when given, so a null sequence produces an empty request
			// instead of throwing.
			if (paths != null)
			{
				// Goes through AddPaths, which skips null entries and does not check SourcePath,
				// unlike AddPath.
				AddPaths(paths);
			}
			JobId = null;
			Name = "transfer-api";
			RemotePathsInUncFormat = true;
			RetryStrategy = RetryStrategies.CreateExpBackoffStrategy();
			SourcePathResolver = null;
			SubmitApmMetrics = true;
			Tag = null;
			TargetPathResolver = null;
			TargetPath = targetPath;
			// BatchNumber and TotalBatchCount stay 0 unless the request comes from a serialized
			// batch, since their setters are internal.
			TotalBatchCount = 0; // optional
		}

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequest" /> class.
		/// </summary>
		/// <param name="configuration">The transfer request configuration.</param>
		public TransferRequest(TransferRequestConfiguration configuration)
			: this(configuration, null)
		{
		}

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequest" /> class.
		/// </summary>
		/// <param name="configuration">The transfer request configuration.</param>
		/// <param name="paths">The paths to be transferred.</param>
		public TransferRequest(TransferRequestConfiguration configuration, IEnumerable<TransferPath> paths)
			: this(configuration, paths, null)
		{
		}

		/// <summary>
		///     Initializes a new instance of the <see cref="TransferRequest" /> class.
		/// </summary>
		/// <param name="configuration">The transfer request configuration.</param>
		/// <param name="paths">The paths to be transferred.</param>
		/// <param name="context">The transfer context.</param>
		public TransferRequest(TransferRequestConfiguration configuration, IEnumerable<TransferPath> paths, TransferContext context)
		{
			// A null configuration throws here, before any property is set.
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}
			
			Application = configuration.Application;
			BatchNumber = 0; //optional
			// Keeps the configured ClientRequestId and only generates a new one when none is set.
			ClientRequestId = configuration.ClientRequestId ?? Guid.NewGuid();
			Context = context;
			Direction = configuration.Direction;
			JobId = configuration.JobId;
			Name = configuration.Name;
			RemotePathsInUncFormat = configuration.RemotePathsInUncFormat;
			// A positive RetryWaitTimeSeconds selects fixed-interval retries. Zero, the default,
			// or a negative value falls back to exponential back-off.
			RetryStrategy = configuration.RetryWaitTimeSeconds > 0 ? RetryStrategies.CreateFixedTimeStrategy(configuration.RetryWaitTimeSeconds) : RetryStrategies.CreateExpBackoffStrategy();
			SourcePathResolver = null;
			SubmitApmMetrics = configuration.SubmitApmMetrics;
			Tag = null;
			TargetPathResolver = null;
			TargetPath = configuration.TargetPath;
			TotalBatchCount = 0; // optional
			if (paths != null)
			{
				AddPaths(paths);
			}
		}

		/// <summary>
		///		Gets or sets the application client.
		/// </summary>
		public string Application { get; set; }

		/// <summary>
		///     Gets or sets the job batch number. Valid values are: greater than or equal to 1.
		/// </summary>
		public int BatchNumber { get; internal set; }

		/// <summary>
		///     Gets or sets a reference identifier for the client application made the request.
		/// </summary>
		public Guid? ClientRequestId { get; set; }

		/// <summary>
		///     Gets or sets the transfer context.
		/// </summary>
		public TransferContext Context { get; set; }

		/// <summary>
		///     Gets or sets the direction of the job, such as Send and Receive (Pull). Supported values are
		///     <see cref="TransferDirection.Download" /> and <see cref="TransferDirection.Upload" />.
		/// </summary>
		public TransferDirection Direction { get; set; }

		/// <summary>
		///     Gets or sets the main job identifier.
		/// </summary>
		public Guid? JobId { get; set; }

		/// <summary>
		///     Gets or sets the name for the job.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		///     Represents an immutable collection of <see cref="TransferPath" /> to be transferred.
		/// </summary>
		public IReadOnlyList<TransferPath> Paths
		{
			// Returns the live backing list rather than a copy, so callers see later AddPath and
			// ClearPaths changes.
			get
			{
				return requestPaths;
			}
		}

		/// <summary>
		///     Gets or sets whether or not the remote paths should be formatted as a network share. If <c>true</c>, the remote path
		///     will be formatted similar to "\\RelativityTransfer\ClientName\Data\test.txt". Otherwise directories are
		///     not handled and only files are written on a network share, with the remote path 
		///     formatted similar to "\\RelativityTransfer\ClientName\Data-test.txt".
		/// </summary>
		public bool RemotePathsInUncFormat { get; set; }

		/// <summary>
		///     Gets or sets the retry strategy when a transient error occurs. Values can be set using the <see cref="RetryStrategies" /> class.
		/// </summary>
		public IRetryStrategy RetryStrategy { get; set; }

		/// <summary>
		///     Gets or sets a user-defined object that will be called allowing for dynamic creation of the source path.
		///     Can be set to <c>null</c>.
		/// </summary>
		public IRemotePathResolver SourcePathResolver { get; set; }

		/// <summary>
		///     Gets or sets whether or not to submit APM metrics related to the job. The condition to log metrics is based on the
		///     <see cref="GlobalServicesConfiguration.ServiceMetricsDisabled" /> configuration; if it is <c>true</c> this property
		///     will be always <c>false</c> implementing an OR logic.
		/// </summary>
		public bool SubmitApmMetrics { get; set; }

		/// <summary>
		///     Gets or sets the user-defined transfer tag.
		/// </summary>
		public object Tag { get; set; }

		/// <summary>
		///     Gets or sets the target path(s) of the job. Can be an UNC path (e.g. \\server\share) or if operating in a multi-agent
		///     environment path-routing can be applicable by using the format [AGT:{ArtifactID}:{Direction}]..
		/// </summary>
		public string TargetPath { get; set; }

		/// <summary>
		///     Gets or sets a user-defined object that will be called allowing for dynamic creation of the target path.
		///     Can be set to <c>null</c>.
		/// </summary>
		public IRemotePathResolver TargetPathResolver { get; set; }

		/// <summary>
		///     Gets or sets the total batch count. Valid values are: greater than or equal to 1.
		/// </summary>
		public int TotalBatchCount { get; internal set; }

		/// <summary>
		///     Builds a new request from the given <see cref="TransferRequestConfiguration" />.
		/// </summary>
		/// <param name="configuration">The <see cref="TransferRequestConfiguration" /> that will be used to create the request.</param>
		/// <returns>Returns a new <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromConfiguration(TransferRequestConfiguration configuration)
		{
			return FromConfiguration(configuration, (TransferContext)null);
		}

		/// <summary>
		///     Builds a new request from the given <see cref="TransferRequestConfiguration" />.
		/// </summary>
		/// <param name="configuration">The <see cref="TransferRequestConfiguration" /> that will be used to create the request.</param>
		/// <param name="context">The transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromConfiguration(TransferRequestConfiguration configuration, TransferContext context)
		{
			return FromConfiguration(configuration, null, context);
		}

		/// <summary>
		///     Builds a new request from the given <see cref="TransferRequestConfiguration" />.
		/// </summary>
		/// <param name="configuration">The <see cref="TransferRequestConfiguration" /> that will be used to create the request.</param>
		/// <param name="paths">The paths that will be used to create the request.</param>
		/// <returns>Returns a new <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromConfiguration(TransferRequestConfiguration configuration, IEnumerable<TransferPath> paths)
		{
			return FromConfiguration(configuration, paths, null);
		}

		/// <summary>
		///     Builds a new request from the given <see cref="TransferRequestConfiguration" />.
		/// </summary>
		/// <param name="configuration">The <see cref="TransferRequestConfiguration" /> that will be used to create the request.</param>
		/// <param name="paths">The paths that will be used to create the request.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromConfiguration(TransferRequestConfiguration configuration, IEnumerable<TransferPath> paths, TransferContext context)
		{
			return new TransferRequest(configuration, paths, context);
		}

		/// <summary>
		///	Builds a new download request for the given path, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="path">A download path.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(TransferPath path)
		{
			return ForDownload(path, (string)null);
		}

		/// <summary>
		///	Builds a new download request for the given path, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="path">A download path.</param>
		/// <param name="targetPath">A path on the client where transferred files will be written.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(TransferPath path, string targetPath)
		{
			return ForDownload(path, targetPath, null);
		}

		/// <summary>
		///	Builds a new download request for the given path, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="path">A download path.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(TransferPath path, TransferContext context)
		{
			return ForDownload(path, null, context);
		}

		/// <summary>
		///	Builds a new download request for the given path, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="path">A download path.</param>
		/// <param name="targetPath">A path on the client where transferred files will be written.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(TransferPath path, string targetPath, TransferContext context)
		{
			// The single path is wrapped in a one-item array. A null path becomes a null entry,
			// which AddPaths skips, giving an empty request.
			return ForDownload(new[] { path }, targetPath, context);
		}

		/// <summary>
		///	Builds a new download request for the given paths, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="paths">Download paths.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(IEnumerable<TransferPath> paths)
		{
			return ForDownload(paths, (string)null);
		}

		/// <summary>
		///	Builds a new download request for the given paths, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="paths">Download paths.</param>
		/// <param name="targetPath">A path on the client where transferred files will be written.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(IEnumerable<TransferPath> paths, string targetPath)
		{
			return ForDownload(paths, targetPath, null);
		}

		/// <summary>
		///	Builds a new download request for the given paths, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="paths">Download paths.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(IEnumerable<TransferPath> paths, TransferContext context)
		{
			return ForDownload(paths, null, context);
		}

		/// <summary>
		///	Builds a new download request for the given paths, which will be transferred from the
		///	agent service to the local client machine. No target path is required but can be specified if files should be written 
		///	to disk on the client side.
		/// </summary>
		/// <param name="paths">Download paths.</param>
		/// <param name="targetPath">A path on the client where transferred files will be written.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownload(IEnumerable<TransferPath> paths, string targetPath, TransferContext context)
		{
			return new TransferRequest(TransferDirection.Download, paths, targetPath, context);
		}

		/// <summary>
		///     Builds a new download job request. Paths can be added after the job has been created.
		/// </summary>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownloadJob()
		{
			return ForDownloadJob((string)null, null);
		}

		/// <summary>
		///     Builds a new download job request with the given target path. Paths can be added after the job has been created.
		/// </summary>
		/// <param name="targetPath">The target path.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownloadJob(string targetPath)
		{
			return ForDownloadJob(targetPath, null);
		}

		/// <summary>
		///     Builds a new download job request with the given transfer context and no target path. Paths can be added after the
		///     job has been created.
		/// </summary>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownloadJob(TransferContext context)
		{
			return ForDownloadJob(null, context);
		}

		/// <summary>
		///     Builds a new download job request with the given target path and transfer context. Paths can be added after the job
		///     has been created.
		/// </summary>
		/// <param name="targetPath">The target path.</param>
		/// <param name="context">The transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as a download request.</returns>
		public static TransferRequest ForDownloadJob(string targetPath, TransferContext context)
		{
			// Passes an empty array so the job starts with no paths; paths are expected to be
			// added afterwards.
			return ForDownload(new TransferPath[] { }, targetPath, context);
		}

		/// <summary>
		///     Builds a new upload request for the given path, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="path">An upload path.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(TransferPath path)
		{
			return ForUpload(path, (string)null);
		}

		/// <summary>
		///     Builds a new upload request for the given path, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="path">An upload path.</param>
		/// <param name="targetPath">The target path for the upload.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(TransferPath path, string targetPath)
		{
			return ForUpload(path, targetPath, null);
		}

		/// <summary>
		///     Builds a new upload request for the given path, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="path">An upload path.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(TransferPath path, TransferContext context)
		{
			return ForUpload(path, null, context);
		}

		/// <summary>
		///     Builds a new upload request for the given path, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="path">An upload path.</param>
		/// <param name="targetPath">The target path for the upload.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(TransferPath path, string targetPath, TransferContext context)
		{
			// The single path is wrapped in a one-item array. A null path becomes a null entry,
			// which AddPaths skips, giving an empty request.
			return ForUpload(new[] { path }, targetPath, context);
		}

		/// <summary>
		///     Builds a new upload request for the given paths, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="paths">Upload paths.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(IEnumerable<TransferPath> paths)
		{
			return ForUpload(paths, (string)null);
		}

		/// <summary>
		///     Builds a new upload request for the given paths, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="paths">Upload paths.</param>
		/// <param name="targetPath">The target path for the upload.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(IEnumerable<TransferPath> paths, string targetPath)
		{
			return ForUpload(paths, targetPath, null);
		}

		/// <summary>
		///     Builds a new upload request for the given paths, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="paths">Upload paths.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(IEnumerable<TransferPath> paths, TransferContext context)
		{
			return ForUpload(paths, null, context);
		}

		/// <summary>
		///     Builds a new upload request for the given paths, which will be transferred from the local client machine to the
		///     agent service.
		/// </summary>
		/// <param name="paths">Upload paths.</param>
		/// <param name="targetPath">The target path for the upload.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUpload(IEnumerable<TransferPath> paths, string targetPath, TransferContext context)
		{
			return new TransferRequest(TransferDirection.Upload, paths, targetPath, context);
		}

		/// <summary>
		///     Builds a new upload job request. Paths can be added after the job has been created.
		/// </summary>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUploadJob()
		{
			return ForUploadJob((string)null);
		}

		/// <summary>
		///     Builds a new upload job. Paths can be added after the job has been created.
		/// </summary>
		/// <param name="targetPath">The target path.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUploadJob(string targetPath)
		{
			return ForUploadJob(targetPath, null);
		}

		/// <summary>
		///     Builds a new upload job. Paths can be added after the job has been created.
		/// </summary>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUploadJob(TransferContext context)
		{
			return ForUploadJob(null, context);
		}

		/// <summary>
		///     Builds a new upload job. Paths can be added after the job has been created.
		/// </summary>
		/// <param name="targetPath">The target path.</param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new <see cref="TransferRequest" /> as an upload request.</returns>
		public static TransferRequest ForUploadJob(string targetPath, TransferContext context)
		{
			// Passes an empty array so the job starts with no paths; paths are expected to be
			// added afterwards.
			return ForUpload(new TransferPath[] { }, targetPath, context);
		}

		/// <summary>
		///     Builds a new request from the given <see cref="EnumeratedPathsResult" />. The request will be a download or upload
		///     based on whether or not the set of paths are local.
		/// </summary>
		/// <param name="searchPathsResult">
		///     The <see cref="EnumeratedPathsResult" /> that will be used to create the request with a set
		///     of transfer paths.
		/// </param>
		public static TransferRequest FromSearchResult(EnumeratedPathsResult searchPathsResult)
		{
			return FromSearchResult(searchPathsResult, new TransferContext());
		}

		/// <summary>
		///     Builds a new request from the given <see cref="EnumeratedPathsResult" />. The request will be a download or upload
		///     based on whether or not the set of paths are local.
		/// </summary>
		/// <param name="searchPathsResult">
		///     The <see cref="EnumeratedPathsResult" /> that will be used to create the request with a set
		///     of transfer paths.
		/// </param>
		/// <param name="context">A transfer context.</param>
		public static TransferRequest FromSearchResult(EnumeratedPathsResult searchPathsResult, TransferContext context)
		{
			if (searchPathsResult == null)
			{
				throw new ArgumentNullException(nameof(searchPathsResult));
			}

			// LocalPaths decides direction: local paths are uploaded and remote paths are
			// downloaded. TargetPath is left null.
			return new TransferRequest(searchPathsResult.LocalPaths ? TransferDirection.Upload : TransferDirection.Download, searchPathsResult.Paths, null, context);
		}

		/// <summary>
		///     Builds a new request from the given <see cref="SerializedBatch" />. The request will be a download or upload
		///     based on whether or not the set of paths are local within the serialization file.
		/// </summary>
		/// <param name="batch">
		///     The <see cref="SerializedBatch" /> that will be used to create the request with a set
		///     of transfer paths and direction.
		/// </param>
		/// <returns>Returns a new upload or download <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromSerializedBatch(SerializedBatch batch)
		{
			return FromSerializedBatch(batch, new TransferContext());
		}

		/// <summary>
		///     Builds a new request from the given <see cref="SerializedBatch" />. The request will be a download or upload
		///     based on whether or not the set of paths are local within the serialization file.
		/// </summary>
		/// <param name="batch">
		///     The <see cref="SerializedBatch" /> that will be used to create the request with a set
		///     of transfer paths and direction.
		/// </param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new upload or download <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromSerializedBatch(SerializedBatch batch, TransferContext context)
		{
			if (batch == null)
			{
				throw new ArgumentNullException(nameof(batch));
			}
		
			// Creates the request first, with direction and batch numbers, then loads the paths
			// from the batch file.
			var request = FromSerializedBatchForJob(batch, context);
			request.AddPaths(batch);
			return request;
		}

		/// <summary>
		///     Builds a new request from the given <see cref="SerializedBatch" />. The request will be a download or upload
		///     based on whether or not the set of paths are local within the serialization file.
		/// </summary>
		/// <param name="batch">
		///     The <see cref="SerializedBatch" /> that will be used to create the request with a set
		///     of transfer paths and direction.
		/// </param>
		/// <returns>Returns a new upload or download <see cref="TransferRequest" />.</returns>
		public static TransferRequest FromSerializedBatchForJob(SerializedBatch batch)
		{
			return FromSerializedBatchForJob(batch, new TransferContext());
		}

		/// <summary>
		///     Builds a new download or upload job request based on the given <see cref="SerializedBatch" />. Paths
		///     will be added after the job has been created.
		/// </summary>
		/// <param name="batch">
		///     The <see cref="SerializedBatch" /> that will be used to create the job request with a direction.
		/// </param>
		/// <param name="context">A transfer context.</param>
		/// <returns>Returns a new download or upload <see cref="TransferRequest" />based on the set direction.</returns>
		public static TransferRequest FromSerializedBatchForJob(SerializedBatch batch, TransferContext context)
		{
			if (batch == null)
			{
				throw new ArgumentNullException(nameof(batch));
			}

			// Built through the parameterless constructor and then overwritten. RetryStrategy is
			// not set here, so it keeps the exponential back-off default from that constructor.
			return new TransferRequest
			{
				Application = null,
				BatchNumber = batch.BatchNumber,
				ClientRequestId = Guid.NewGuid(),
				Context = context,
				Direction = batch.LocalPaths ? TransferDirection.Upload : TransferDirection.Download,
				JobId = null,
				Name = "transfer-api",
				RemotePathsInUncFormat = true,
				SubmitApmMetrics = true,
				TotalBatchCount = batch.TotalBatchCount
			};
		}

		/// <summary>
		///     Adds a path to be transfer to the underlying collection.
		/// </summary>
		/// <exception cref="ArgumentNullException">If the <paramref name="path" /> argument is null or empty.</exception>
		/// <param name="path">The <see cref="TransferPath" />.</param>
		public void AddPath(TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}
			// Only this single-path method rejects an empty SourcePath; AddPaths adds entries
			// without that check.
			if (string.IsNullOrEmpty(path.SourcePath))
			{
				throw new ArgumentException(CoreStrings.SourcePathArgumentExceptionMessage, nameof(path));
			}
			requestPaths.Add(path);
		}

		/// <summary>
		///     Adds a collection of paths to be transferred to the underlying collection.
		/// </summary>
		/// <exception cref="ArgumentNullException">If the <paramref name="paths" /> argument is null.</exception>
		/// <param name="paths">The paths.</param>
		public void AddPaths(IEnumerable<TransferPath> paths)
		{
			if (paths == null)
			{
				throw new ArgumentNullException(nameof(paths));
			}
			foreach (TransferPath path in paths)
			{
				// Null entries are skipped silently, so a batch containing nulls still loads its
				// other paths.
				if (path == null)
				{
					continue;
				}
				requestPaths.Add(path);
			}
		}

		/// <summary>
		///     Adds all paths within a serialization batch file to the underlying collection. This is used when processing
		///     a batch file obtained from the <see cref="IAgentManager.EnumDirectoryAsync(string,Relativity.Transfer.TransferPath,IList{string},Guid?,string)" />
		///     method.
		/// </summary>
		/// <exception cref="FileNotFoundException">if the batch file does not exist.</exception>
		/// <exception cref="ArgumentNullException">if the <paramref name="batch" /> argument is null.</exception>
		/// <remarks>
		///     File paths added to the underlying collection are deleted after transferred, ensuring memory is not
		///     used up. A new batch information can be obtain at anytime with the
		///     <see cref="IAgentManager.GetBatchInfoAsync(string,Guid?)" /> method
		/// </remarks>
		/// <param name="batch">The serialization batch.</param>
		public void AddPaths(SerializedBatch batch)
		{
			if (batch == null)
			{
				throw new ArgumentNullException(nameof(batch));
			}
			// Reads the batch file with JsonFileSerializer and converts each DTO to a TransferPath
			// before the shared AddPaths handles them.
			var deserializedBatch = JsonFileSerializer.Deserialize<SerializedPathsBatchDto>(batch.File);
			IEnumerable<TransferPath> paths = deserializedBatch.Paths.Select(TransferPathDto.ConvertToPath);
			AddPaths(paths);
		}

		/// <summary>
		///     Clears this request creating a new instance.
		/// </summary>
		public void Clear()
		{
			// The reset values differ from the constructor defaults: ClientRequestId and
			// RetryStrategy become null, Direction becomes None and RemotePathsInUncFormat becomes
			// false. Set them again before reusing the request.
			Application = null;
			BatchNumber = 0;
			ClientRequestId = null;
			Context = null;
			Direction = TransferDirection.None;
			JobId = null;
			Name = "transfer-api";
			requestPaths.Clear();
			RemotePathsInUncFormat = false;
			RetryStrategy = null;
			SourcePathResolver = null;
			SubmitApmMetrics = true;
			Tag = null;
			TargetPath = null;
			TargetPathResolver = null;
			TotalBatchCount = 0;
		}

		/// <summary>
		///     Clears paths from this request. Once the request has been submitted using the
		///     <see cref="IAgentManager.SubmitTransferRequestAsync(Relativity.Transfer.ITransferRequest,System.Threading.CancellationToken)" />
		///     , calling this method maybe useful as paths are no longer required and unused memory can be freed.
		/// </summary>
		public void ClearPaths()
		{
			requestPaths.Clear();
		}

		/// <summary>
		///     A string representation of this request useful for debugging and logging properties.
		/// </summary>
		/// <returns>Returns a pretty formatted <see cref="string" /> representation of this instance.</returns>
		public override string ToString()
		{
			return ToPretty(CollectLoggableProperties());
		}

		/// <summary>
		/// Returns only summary fields and a path count, never the paths themselves, to keep the
		/// log line short.
		/// </summary>
		private IEnumerable<string> CollectLoggableProperties()
        {
            string jobId = JobId != null ? JobId.Value.ToString() : "<empty>";
            string targetPath = string.IsNullOrEmpty(TargetPath) ? "<empty>" : TargetPath;
            string application = string.IsNullOrEmpty(Application) ? "<empty>" : Application;
            string clientRequestId = ClientRequestId != null ? ClientRequestId.Value.ToString() : "<empty>";
            int pathCount = Paths.Count;

            return new[]
            {
                "Application: " + application,
                "JobId: " + jobId,
                "ClientRequestId: " + clientRequestId,
                $"{nameof(BatchNumber)}: {BatchNumber}",
                $"{nameof(TotalBatchCount)}: {TotalBatchCount}",
                "TargetPath: " + targetPath,
                $"PathsCount: {pathCount}",
                $"{nameof(RemotePathsInUncFormat)}: {RemotePathsInUncFormat}",
                $"{nameof(SubmitApmMetrics)}: {SubmitApmMetrics}"
            };
        }

		private static string ToPretty(IEnumerable<string> list)
		{
			var sb = new StringBuilder();
			// The separator starts empty, so ", " appears only between items and never at the
			// start.
			string separator = "";
			foreach (var item in list)
			{
				sb.Append(separator).Append(item);
				separator = ", ";
			}
			return sb.ToString();
		}
	}
}
