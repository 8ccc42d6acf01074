namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using System.Text;
	using global::Aspera.Transfer;
	using Relativity.Transfer.Aspera.Resources;

	/// <summary>
	/// Defines the Aspera Fasp object used to start and control Aspera FASP transfers.
	/// </summary>
	internal class AsperaFaspService
	{
		#region Fields
		/// <summary>
		/// The lock object is static, so RetryCount reads and writes are serialized across every
		/// instance of this class, not just per instance.
		/// </summary>
		private static readonly object SyncRoot = new object();
		private readonly ITransferLog log;
		private readonly AsperaClientConfiguration configuration;
		private readonly IAsperaFaspProxy faspProxy;
		private readonly IFileSystemService fileSystemService;
		private int retryCount;
		#endregion Fields

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaFaspService" /> class.
		/// </summary>
		/// <param name="log">Defines the log the transfer request should use.</param>
		/// <param name="configuration">Defines the configuration of the Aspera connection.</param>
		/// <param name="proxy">Defines the proxy to run Aspera commands.</param>
		/// <param name="fileSystemService">Defines the file system service.</param>
		public AsperaFaspService(
			ITransferLog log,
			AsperaClientConfiguration configuration,
			IAsperaFaspProxy proxy,
			IFileSystemService fileSystemService)
		{
			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (proxy == null)
			{
				throw new ArgumentNullException(nameof(proxy));
			}

			if (fileSystemService == null)
			{
				throw new ArgumentNullException(nameof(fileSystemService));
			}

			this.log = log;
			this.configuration = configuration;
			this.faspProxy = proxy;
			this.fileSystemService = fileSystemService;
		}

		/// <summary>
		/// Gets or sets the number of times to retry the Aspera FASP transfer.
		/// </summary>
		public int RetryCount
		{
			get
			{
				lock (SyncRoot)
				{
					return this.retryCount;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.retryCount = value;
				}
			}
		}

		/// <summary>
		/// Encodes the cookie string encoding the name of the file and the Cookie Id.
		/// </summary>
		/// <param name="name">Defines the name of the file.</param>
		/// <param name="cookie">Defines the cookie id used by the Aspera client.</param>
		/// <returns>Gets an encoded cookie.</returns>
		public static string EncodeCookieString(string name, Guid cookie)
		{
			if (string.IsNullOrWhiteSpace(name))
			{
				// A blank or whitespace name yields just the cookie GUID, without the aspera.scp
				// prefix or a trailing name segment.
				return cookie.ToString();
			}

			// Example: name "Job1" gives "aspera.scp:<cookie guid>:Job1", which the three-argument
			// overload then extends with ":job_id:<job guid>".
			return $"aspera.scp:{cookie}:{name}";
		}

		/// <summary>
		/// Encodes the cookie string encoding the name of the file, Cookie Id and Job Id for data transfer.
		/// </summary>
		/// <param name="name">Defines the name of the file.</param>
		/// <param name="jobId">Defines the job id used by Aspera service.</param>
		/// <param name="cookie">Defines the cookie id used by the Aspera client.</param>
		/// <returns>Gets an encoded cookie.</returns>
		public static string EncodeCookieString(string name, Guid jobId, Guid cookie)
		{
			// The job id is always appended, even when the name is blank, so a blank name yields
			// "<cookie guid>:job_id:<job guid>".
			return $"{EncodeCookieString(name, cookie)}:job_id:{jobId}";
		}

		/// <summary>
		/// Creates an Aspera job.
		/// </summary>
		/// <param name="request">Defines the transfer request to create an Aspera job for.</param>
		/// <param name="listener">Listener that handles job events.</param>
		/// <returns>Gets the session id for the job.</returns>
		/// <exception cref="System.ArgumentNullException">request - The request cannot be null.</exception>
		/// <exception cref="System.ArgumentNullException">listener - The listener cannot be null.</exception>
		public Guid CreateAsperaJob(ITransferRequest request, FileTransferListener listener)
		{
			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			if (listener == null)
			{
				throw new ArgumentNullException(nameof(listener));
			}

			// The runtime is set up before anything else, on every job creation, so later proxy
			// calls and the job order run against an initialized runtime.
			this.faspProxy.SetupRuntime();

			// Create client request id and job id if they don't exist
			if (request.ClientRequestId == null)
			{
				// Missing ids are written back into the request, so the caller sees the same ids
				// that went into the cookie and the job order.
				request.ClientRequestId = Guid.NewGuid();
			}

			if (!request.JobId.HasValue)
			{
				request.JobId = Guid.NewGuid();
			}

			FileLocation source;
			FileLocation target;

			if (request.Direction == TransferDirection.Upload)
			{
				source = new LocalFileLocation();
				// The remote location is built with no paths; files are added later through
				// AddFile on the persistent session.
				target = this.CreateRemoteFileLocation(new TransferPath[0]);
			}
			else
			{
				source = this.CreateRemoteFileLocation(new TransferPath[0]);
				target = new LocalFileLocation();
			}

			// The request name, job id and client request id make up the cookie, so they must be
			// settled before this call.
			XferParams parameters = this.CreateTransferParameters(request.Name, request.JobId.Value, request.ClientRequestId.Value);
			JobOrder jobOrder = new JobOrder(source, target, parameters);
			return this.faspProxy.StartTransfer(jobOrder, request.JobId.Value, this.RetryCount, listener);
		}

		/// <summary>
		/// Locks the Aspera session.
		/// </summary>
		/// <param name="sessionId">Defines the session that uniquely identifies the Aspera job.</param>
		public void LockSession(Guid sessionId)
		{
			if (sessionId == Guid.Empty)
			{
				throw new ArgumentException(AsperaStrings.SessionIdArgumentExceptionMessage, nameof(sessionId));
			}

			this.faspProxy.LockPersistentSession(sessionId);
		}

		/// <summary>
		/// Initializes a new session to add source files after creating the job.
		/// </summary>
		/// <remarks>Use after the job is already created and started</remarks>
		/// <param name="sessionId">Defines the session id.</param>
		/// <param name="path">Defines the source and target file to add to Aspera.</param>
		/// <exception cref="TransferException">Could not add the transfer path.</exception>
		/// <exception cref="ArgumentException">The sessionId is empty.</exception>
		public void AddFile(Guid sessionId, TransferPath path)
		{
			if (sessionId == Guid.Empty)
			{
				throw new ArgumentException(AsperaStrings.SessionIdArgumentExceptionMessage, nameof(sessionId));
			}

			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			if (string.IsNullOrEmpty(path.SourcePath))
			{
				throw new ArgumentException(Relativity.Transfer.Resources.CoreStrings.SourcePathArgumentExceptionMessage, nameof(path));
			}

			if (string.IsNullOrEmpty(path.TargetPath))
			{
				throw new ArgumentException(Relativity.Transfer.Resources.CoreStrings.TargetPathArgumentExceptionMessage, nameof(path));
			}

			try
			{
				this.faspProxy.AddPersistentPath(sessionId, path);
			}
			catch (FaspManagerException ex)
			{
				throw new TransferException(AsperaStrings.AddSourceExcpetionMessage, ex);
			}
		}

		/// <summary>
		/// Gets if the session id exists.
		/// </summary>
		/// <param name="sessionId">Defines the Aspera job session id.</param>
		/// <returns>Gets if the session id exists.</returns>
		public bool JobExists(Guid sessionId)
		{
			if (sessionId == Guid.Empty)
			{
				throw new ArgumentException(AsperaStrings.SessionIdArgumentExceptionMessage, nameof(sessionId));
			}

			return this.faspProxy.GetSessionIds().Any(x => x == sessionId);
		}

		/// <summary>
		/// Cancels the Aspera FASP job.
		/// </summary>
		/// <param name="sessionId">Defines the Aspera job id.</param>
		/// <param name="persist">Defines if the job can continue if cancelled.</param>
		/// <param name="listener">Listener that handles job events.</param>
		public void CancelJob(Guid sessionId, bool persist, FileTransferListener listener)
		{
			if (sessionId == Guid.Empty)
			{
				throw new ArgumentException(AsperaStrings.SessionIdArgumentExceptionMessage, nameof(sessionId));
			}

			// An unknown session is logged and ignored instead of throwing, so cancelling twice is
			// harmless.
			if (!this.faspProxy.GetSessionIds().Any(x => x == sessionId))
			{
				this.log.LogInformation("The Aspera '{SessionId}' session cannot be cancelled because the job does not exist.", sessionId);
				return;
			}

			this.log.LogInformation("Preparing to cancel the '{SessionId}' Aspera session.", sessionId);

			// The listener is detached first so no further events reach it while the transfer is
			// cancelled and the session removed.
			this.faspProxy.RemoveJobListener(sessionId, listener);
			this.faspProxy.CancelTransfer(sessionId, persist);
			this.faspProxy.RemoveSession(sessionId);

			this.log.LogInformation("Successfully cancelled the '{SessionId}' Aspera session.", sessionId);
		}

		/// <summary>
		/// Removes the Aspera FASP job.
		/// </summary>
		/// <param name="sessionId">Defines the Aspera job id.</param>
		/// <param name="listener">Listener that handles job events.</param>
		public void RemoveJob(Guid sessionId, FileTransferListener listener)
		{
			if (sessionId == Guid.Empty)
			{
				throw new ArgumentException(AsperaStrings.SessionIdArgumentExceptionMessage, nameof(sessionId));
			}

			// As with cancel, removing a session that no longer exists only logs and returns.
			if (!this.faspProxy.GetSessionIds().Any(x => x == sessionId))
			{
				this.log.LogInformation("The Aspera '{SessionId}' job cannot be removed because the job does not exist.", sessionId);
				return;
			}

			try
			{
				this.faspProxy.RemoveJobListener(sessionId, listener);
			}
			finally
			{
				// The session is removed even if detaching the listener throws; that exception
				// still propagates afterwards.
				this.faspProxy.RemoveSession(sessionId);
			}
		}

		private RemoteFileLocation CreateRemoteFileLocation(IEnumerable<TransferPath> paths)
		{
			RemoteFileLocation remoteFile;

			try
			{
				AsperaCredential asperaCredential = new AsperaCredential(this.configuration.Credential);
				// A configured key file selects SSH key authentication, and then the file must
				// exist and a security token must be set; otherwise the account password is used.
				if (!string.IsNullOrEmpty(this.configuration.SshPrivateKeyFile))
				{
					if (!this.fileSystemService.FileExists(this.configuration.SshPrivateKeyFile))
					{
						throw new TransferException(string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaSshPrivateKeyFileNotFoundArgumentExceptionMessage, this.configuration.SshPrivateKeyFile), true);
					}

					if (string.IsNullOrEmpty(this.configuration.SecurityToken))
					{
						throw new TransferException(string.Format(CultureInfo.CurrentCulture, AsperaStrings.AsperaSecurityTokenArgumentExceptionMessage), true);
					}

					remoteFile = new RemoteFileLocation(asperaCredential.Host.ToString(), asperaCredential.AccountUserName.UnprotectData(), this.configuration.SshPrivateKeyFile, this.configuration.SshPassphrase);
				}
				else
				{
					remoteFile = new RemoteFileLocation(asperaCredential.Host.ToString(), asperaCredential.AccountUserName.UnprotectData(), asperaCredential.AccountPassword.UnprotectData());
				}
			}
			catch (Exception ex)
			{
				// Any failure while building credentials, including the checks above, is rewrapped
				// as a TransferException with the same message and the flag set to true; the inner
				// exception is not kept.
				throw new TransferException(ex.Message, true);
			}

			foreach (TransferPath path in paths)
			{
				// Paths are checked only after the location is built, so this ArgumentException is
				// not rewrapped.
				if (string.IsNullOrEmpty(path.SourcePath))
				{
					throw new ArgumentException(AsperaStrings.AsperaTargetPathArgumentExceptionMessage, nameof(paths));
				}

				if (string.IsNullOrEmpty(path.TargetFileName))
				{
					// Without a target file name the source path alone is added; otherwise the
					// file is renamed to the target name.
					remoteFile.addPath(path.SourcePath);
				}
				else
				{
					remoteFile.addPath(path.SourcePath, path.TargetFileName);
				}
			}

			return remoteFile;
		}

		private XferParams CreateTransferParameters(string name, Guid jobId, Guid cookie)
		{
			// The log directory is created, or resolved, under the configured directory with an
			// "Aspera-Transfers" subfolder before the parameters are built.
			string transferLogDirectory = TransferHelper.CreateTransferLogDirectory(this.log, this.fileSystemService, this.configuration.TransferLogDirectory, "Aspera-Transfers");
			string asperaTokenString = string.Empty;

			if (!string.IsNullOrEmpty(this.configuration.SecurityToken))
			{
				// Example: a token "abc" becomes "Basic YWJj". Without a token the value stays
				// empty.
				asperaTokenString = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(this.configuration.SecurityToken));
			}

			XferParams transferParameters = new XferParams
			{
				reportSkippedFiles = this.configuration.ReportNotOverriddenFiles,
				cookie = EncodeCookieString(name, jobId, cookie), // used to resume
				createDirs = this.configuration.CreateDirectories,
				cipher = TypeHelper.ParseEnum<Cipher>(this.configuration.EncryptionCipher, Cipher.AES128, this.log),
				httpFallback = null,
				localLogDir = transferLogDirectory,
				minimumRateKbps = this.configuration.MinDataRateMbps * 1000, // megabits to kilobits per second
				overwritePolicy = TypeHelper.ParseEnum<OverwritePolicy>(this.configuration.OverwritePolicy, OverwritePolicy.Always, this.log),
				partialFileSuffix = null,
				persist = true, // ability to resume the job
				policy = TypeHelper.ParseEnum<Policy>(this.configuration.Policy, Policy.Fixed, this.log),
				preserveDates = this.configuration.PreserveDates,
				resumeCheck = TypeHelper.ParseEnum<Resume>(this.configuration.ResumeCheck, Resume.Sparse, this.log),
				retryTimeoutS = Convert.ToInt32(this.configuration.HttpTimeoutSeconds),
				saveBeforeOverwriteEnabled = this.configuration.SaveBeforeOverwriteEnabled,
				targetRateKbps = this.configuration.TargetDataRateMbps * 1000, // megabits to kilobits per second
				tcpPort = this.configuration.TcpPort,
				udpPort = this.configuration.UdpPortStartRange,
				datagramSize = this.configuration.DatagramSize
			};

			// The parameter set, without the token string, is written to the log at
			// information level.
			this.log.LogInformation(transferParameters.Dump());
			transferParameters.token = asperaTokenString;
			return transferParameters;
		}
	}
}
