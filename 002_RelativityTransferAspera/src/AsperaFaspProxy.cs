namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	using Relativity.Transfer.Aspera.Resources;
	using Relativity.Transfer.Resources;

	using global::Aspera.Transfer;

	/// <summary>
	///     Represents an proxy class to the underlying Aspera FASP manager.
	/// </summary>
	internal class AsperaFaspProxy : IAsperaFaspProxy, IDisposable
	{
		/// <summary>
		///     Defines the synchronization object used throughout this class.
		/// </summary>
		private static readonly object SyncRoot = new object();

		/// <summary>
		///     Defines the transfer log.
		/// </summary>
		private readonly ITransferLog log;

		/// <summary>
		///     Defines the Aspera runtime used.
		/// </summary>
		private readonly AsperaRuntime runtime;

		/// <summary>
		///     Defines the Aspera configuration used.
		/// </summary>
		private readonly AsperaClientConfiguration configuration;

		/// <summary>
		///     Defines the file system isolation service used in operations.
		/// </summary>
		private readonly IFileSystemService fileSystemService;

		/// <summary>
		///     Defines the underlying Aspera FASP manager.
		/// </summary>
		private FaspManager faspManager;

		/// <summary>
		///     A value indicating whether this instance has been disposed.
		/// </summary>
		private bool disposed;

		/// <summary>
		///     Initializes a new instance of the <see cref="AsperaFaspProxy" /> class.
		/// </summary>
		/// <param name="log">The log.</param>
		/// <param name="configuration">The Aspera configuration to utilize when starting a transfer.</param>
		/// <param name="fileSystemService">The file system isolation service used for accessing file paths.</param>
		/// <exception cref="ArgumentNullException">
		///     The supplied <paramref name="log" /> is <c>null</c> -or- supplied
		///     <paramref name="configuration" /> is <c>null</c> -or- The supplied <paramref name="fileSystemService" /> is
		///     <c>null</c>.
		/// </exception>
		public AsperaFaspProxy(ITransferLog log, AsperaClientConfiguration configuration, IFileSystemService fileSystemService)
		{
			if (log == null)
			{
				throw new ArgumentNullException("log");
			}

			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			if (fileSystemService == null)
			{
				throw new ArgumentNullException("fileSystemService");
			}

			this.disposed = false;
			this.faspManager = null;
			this.log = log;
			this.configuration = configuration;
			this.fileSystemService = fileSystemService;
			this.runtime = new AsperaRuntime(this.log);
		}

		/// <summary>
		///     Releases all the resources used by this instance.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		///     Adds the specified listener for the specified job identifier.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <param name="listener">The file transfer listener.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public void AddJobListener(Guid sessionId, FileTransferListener listener)
		{
			// SyncRoot is static, so every proxy instance in the process takes turns on the same
			// lock. FaspManager.getInstance gives them a shared manager.
			lock (SyncRoot)
			{
				CheckInternalState();
				this.faspManager.addJobListener(sessionId.ToString(), listener);
			}
		}

		/// <summary>
		///     Adds the provided persistence path.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <param name="path">The transfer path.</param>
		/// <exception cref="ArgumentNullException">The supplied <paramref name="path" /> is <c>null</c>.</exception>
		/// <exception cref="ArgumentException">
		///     The supplied <see cref="TransferPath.SourcePath" /> is <c>null</c> -or-
		///     <see cref="TransferPath.TargetPath" /> is <c>null</c>.
		/// </exception>
		public void AddPersistentPath(Guid sessionId, TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException("path");
			}

			if (string.IsNullOrEmpty(path.SourcePath))
			{
				throw new ArgumentException(CoreStrings.SourcePathArgumentExceptionMessage, "path");
			}

			if (string.IsNullOrEmpty(path.TargetPath))
			{
				throw new ArgumentException(CoreStrings.TargetPathArgumentExceptionMessage, "path");
			}

			lock (SyncRoot)
			{
				this.CheckInternalState();

				// If no target file name is given, the source file's name is reused. For example,
				// source "C:\a\b.txt" with target "/dst" gives "/dst/b.txt".
				string filename = string.IsNullOrEmpty(path.TargetFileName) ? this.fileSystemService.GetFileName(path.SourcePath) : path.TargetFileName;

				string target;

				// Upload targets are remote paths and are joined with forward slashes. Download
				// targets are local paths and go through the file system service.
				if (path.Direction == TransferDirection.Upload)
				{
					target = PathHelper.CombineUnix(path.TargetPath, filename);
				}
				else
				{
					// Must adjust filenames for UNC paths for Aspera as it is sometimes incorrect
					target = this.fileSystemService.IsUncPath(path.TargetPath) ? this.fileSystemService.CombineUnc(path.TargetPath, filename) : this.fileSystemService.Combine(path.TargetPath, filename);
				}

				// This inner lock re-enters the same monitor that is already held. C# monitors are
				// reentrant, so it does not deadlock and adds no further exclusion.
				lock (SyncRoot)
				{
					// This call is not wrapped in a try block, so a FaspManagerException from it
					// reaches the caller unchanged. LockPersistentSession, by contrast, wraps its
					// exception in a TransferException.
					this.faspManager.addSource(sessionId.ToString(), path.SourcePath, target);
				}
			}
		}

		/// <summary>
		///     Cancels the transfer pertaining to the session.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <param name="persistentSession">A value indicating whether the Aspera session to be cancelled is persistent.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public void CancelTransfer(Guid sessionId, bool persistentSession)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();

				// A persistent session is cancelled and its reference is kept. A non-persistent
				// one is terminated.
				if (persistentSession)
				{
					this.faspManager.cancelTransfer(sessionId.ToString());
				}
				else
				{
					this.faspManager.terminateTransfer(sessionId.ToString());
				}
			}
		}

		/// <summary>
		///     Shows debug information in <c>FaspManager</c> if enabled.
		/// </summary>
		/// <param name="value"><c>true</c> if to enable; otherwise, <c>false</c>.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public void DebugEnabled(bool value)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				this.faspManager.enableFaspDebug(value);
			}
		}

		/// <summary>
		///     Gets the session identifiers combined with the merge identifiers.
		/// </summary>
		/// <returns>A collection of job identifiers.</returns>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public IEnumerable<Guid> GetSessionIds()
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				// Select runs lazily, so the Guid parsing happens after the lock is released, when
				// the caller enumerates. It throws FormatException if any session ID is not a GUID
				// string.
				return this.faspManager.getSessionIDList().Cast<string>().Select(x => new Guid(x));
			}
		}

		/// <summary>
		///     Gets the transfer statistics based on the provided session identifier.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <returns>The statistics for the specified transfer job based on its identifier.</returns>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public SessionStats GetSessionStatistics(Guid sessionId)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				return this.faspManager.getSessionStats(sessionId.ToString());
			}
		}

		/// <summary>
		///     Prepares the Aspera background services, configuration settings, and the underlying Aspera FASP manager.
		/// </summary>
		public void SetupRuntime()
		{
			// This is double-checked initialization. The outer check avoids taking the lock once
			// the manager exists, and the inner check stops two threads from installing the
			// runtime twice.
			if (this.faspManager == null)
			{
				lock (SyncRoot)
				{
					if (this.faspManager == null)
					{
						// The runtime is installed before the manager instance is fetched, so that
						// the manager starts with the configured environment. If Install throws,
						// faspManager stays null and a later call tries again.
						this.runtime.Install(this.configuration);

						// get instance of FaspManager.
						this.faspManager = FaspManager.getInstance();
						// Completed transfers stay registered so their statistics can still be
						// read. RemoveSession releases them explicitly.
						this.faspManager.AutoRemoveCompletedTransferReferences = false;
						// The handler is added once per successful setup and removed only in
						// Dispose. It only logs; it does not stop the process from terminating.
						AppDomain.CurrentDomain.UnhandledException += this.OnAsperaUnhandledException;
					}
				}
			}
		}

		/// <summary>
		///     Locks the specified persistent Aspera session.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		/// <exception cref="TransferException">An unhandled Aspera exception has occured.</exception>
		public void LockPersistentSession(Guid sessionId)
		{
			lock (SyncRoot)
			{
				try
				{
					this.CheckInternalState();
					this.faspManager.lockPersistentSession(sessionId.ToString());
				}
				catch (FaspManagerException exception)
				{
					// Only the fatal flag survives from the engine exception. Its message and
					// inner exception are not passed on, and the fatal flag is true only when the
					// engine says the transfer is already completed.
					throw new TransferException(AsperaStrings.AsperaClientFaspManagerExceptionMessage, AsperaErrorHelper.IsFatalFaspException(exception));
				}
			}
		}

		/// <summary>
		///     Removes the specified listener for the specified session identifier.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <param name="listener">The file transfer listener.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public void RemoveJobListener(Guid sessionId, FileTransferListener listener)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				this.faspManager.removeJobListener(sessionId.ToString(), listener);
			}
		}

		/// <summary>
		///     Removes the specified Aspera session.
		/// </summary>
		/// <param name="sessionId">The session identifier.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public void RemoveSession(Guid sessionId)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				this.faspManager.removeTransferReference(sessionId.ToString());
			}
		}

		/// <summary>
		///     Sets the target rate and minimum rate for the specified Aspera session.
		/// </summary>
		/// <param name="sessionId">The session identifier</param>
		/// <param name="targetRateKbps">The target rate in Kb/sec.</param>
		/// <param name="minRateKbps">The minimum rate in Kb/sec.</param>
		/// <param name="policy">The <see cref="Policy" />.</param>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public void SetRate(Guid sessionId, int targetRateKbps, int minRateKbps, Policy policy)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				this.faspManager.setRate(sessionId.ToString(), targetRateKbps, minRateKbps, policy);
			}
		}

		/// <summary>
		///     Starts the specified Aspera session.
		/// </summary>
		/// <param name="order">The job order.</param>
		/// <param name="jobId">The job identifier.</param>
		/// <param name="transferRetryCount">The number of times to retry the transfer.</param>
		/// <param name="listener">The file transfer listener.</param>
		/// <returns>The session identifier.</returns>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		public Guid StartTransfer(JobOrder order, Guid jobId, int transferRetryCount, FileTransferListener listener)
		{
			lock (SyncRoot)
			{
				this.CheckInternalState();
				// The engine returns the session ID as a string. If it is not in GUID format, the
				// Guid constructor throws FormatException.
				return new Guid(this.faspManager.startTransfer(order, jobId, transferRetryCount, listener));
			}
		}

		/// <summary>
		///     Check the internal state of this object.
		/// </summary>
		/// <exception cref="ObjectDisposedException">The internal state of the object is disposed.</exception>
		/// <exception cref="TransferException">The FASP manager has not yet been initialized.</exception>
		private void CheckInternalState()
		{
			// The disposed check comes first, so a disposed proxy reports ObjectDisposedException
			// even though Dispose has already set the manager to null.
			if (this.disposed)
			{
				throw new ObjectDisposedException(AsperaStrings.FaspProxyDisposedExceptionMessage);
			}

			if (this.faspManager == null)
			{
				throw new TransferException(AsperaStrings.FaspProxyNotInitializedExceptionMessage);
			}
		}

		/// <summary>
		///     Handles unhandled exceptions encountered by the FASP manager and writes them to the
		///     log.
		/// </summary>
		/// <param name="sender">The sender object.</param>
		/// <param name="e">The unhandled exception event args.</param>
		private void OnAsperaUnhandledException(object sender, UnhandledExceptionEventArgs e)
		{
			// FaspManagerException is tested before the general Exception case so engine failures
			// get their own log message. ExceptionObject can be a non-Exception object, which is
			// handled by the last branch.
			FaspManagerException exception = e.ExceptionObject as FaspManagerException;
			if (exception != null)
			{
				this.log.LogError(exception, "The Aspera FASP manager threw an unhandled exception.");
			}
			else
			{
				Exception ex = e.ExceptionObject as Exception;
				if (ex != null)
				{
					this.log.LogError(ex, "An unhandled exception was thrown.");
				}
				else
				{
					this.log.LogError("An unknown unhandled exception was thrown.");
				}
			}
		}

		/// <summary>
		///     Disposes the underlying resources.
		/// </summary>
		/// <param name="disposing">
		///     <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged
		///     resources.
		/// </param>
		private void Dispose(bool disposing)
		{
			if (this.disposed)
			{
				return;
			}

			if (disposing)
			{
				// The reference is cleared under SyncRoot so that a call already holding the lock
				// finishes before the manager disappears. Only this reference is dropped; the
				// shared manager instance itself is not shut down here.
				lock (SyncRoot)
				{
					this.faspManager = null;
				}

				// The handler is unsubscribed so the AppDomain no longer holds this instance.
				// Without this, a disposed proxy would still be kept alive and would keep logging.
				AppDomain.CurrentDomain.UnhandledException -= this.OnAsperaUnhandledException;
			}

			// The flag is set last and without the lock. A call that checks state concurrently can
			// still see disposed as false, but it then finds faspManager null and throws
			// TransferException instead.
			this.disposed = true;
		}
	}
}
