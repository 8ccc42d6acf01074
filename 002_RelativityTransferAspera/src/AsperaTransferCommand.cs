namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.Transfer.Aspera.EventListeners;

	/// <summary>
	/// The Aspera client's part of a transfer job: it opens a persistent FASP session, adds each path to it and
	/// waits for the path's file event; at the end it locks the session, waits for its stop and removes it.
	/// </summary>
	internal sealed class AsperaTransferCommand : TransferPathCommandBase
	{
		private readonly object syncRoot = new object();
		private readonly AsperaClientConfiguration configuration;
		private AsperaFaspProxy proxy;
		private AsperaFaspService faspService;
		private ListenerHandlerBase[] handlers;
		private AsperaEventListener[] listeners;
		private CancellationTokenSource listenerCancellation;
		private CancellationTokenRegistration cancelRegistration;
		private Guid sessionId;

		public AsperaTransferCommand(ITransferLog log, ITransferRequest request, ITransferJobService jobService, IFileSystemService fileSystemService, AsperaClientConfiguration configuration)
			: base(log, request, jobService, fileSystemService, configuration)
		{
			this.configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
		}

		private ListenerHandlerSession SessionHandler => (ListenerHandlerSession)this.handlers[0];

		private ListenerHandlerTransferEvent TransferHandler => (ListenerHandlerTransferEvent)this.handlers[1];

		private TimeSpan Timeout => TimeSpan.FromSeconds(this.configuration.HttpTimeoutSeconds);

		/// <inheritdoc />
		protected override void OnPreExecute(CancellationToken token)
		{
			this.StartSession(token);
		}

		/// <inheritdoc />
		protected override TransferPathResult OnExecute(TransferPath path, CancellationToken token)
		{
			// A retry runs without PreExecute, so its first path opens the retry's session.
			this.StartSession(token);
			Task<TransferPathResult> result = this.TransferHandler.GetResult(this.JobService.GetJobTransferPath(path));
			try
			{
				this.faspService.AddFile(this.sessionId, path);
			}
			catch (TransferException)
			{
				// A session that takes no more paths has ended, and the engine skips PostExecute once a path
				// throws: it is let go here (with its error once its events are handled), so a retry opens a new one.
				this.SessionHandler.WaitStopJob(token, this.Timeout);
				this.OnPostExecute(token);
				throw;
			}

			result.Wait(token);
			return result.Result;
		}

		/// <inheritdoc />
		protected override void OnPostExecute(CancellationToken token)
		{
			try
			{
				if (this.sessionId == Guid.Empty)
				{
					return;
				}

				if (this.SessionHandler.ErrorMessage == null)
				{
					// Locking tells the session that no more paths come: it stops once it has transferred them.
					this.faspService.LockSession(this.sessionId);
					this.SessionHandler.WaitStopJob(token, this.Timeout);
				}

				foreach (AsperaEventListener listener in this.listeners)
				{
					listener.StopListening(this.Timeout);
				}

				if (this.SessionHandler.ErrorMessage != null)
				{
					this.ThrowSessionError();
				}
			}
			finally
			{
				this.EndSession();
			}
		}

		private void StartSession(CancellationToken token)
		{
			lock (this.syncRoot)
			{
				if (this.sessionId != Guid.Empty)
				{
					return;
				}

				this.proxy = new AsperaFaspProxy(this.Log, this.configuration, this.FileSystemService);
				this.faspService = new AsperaFaspService(this.Log, this.configuration, this.proxy, this.FileSystemService) { RetryCount = this.JobService.Statistics.RetryAttempt };
				this.handlers = new[]
				{
					ListenerFactory.CreateSessionListener(this.Request, this.JobService, this.Log, this.configuration),
					ListenerFactory.CreateTransferListener(this.Request, this.JobService, this.Log, this.configuration),
					ListenerFactory.CreateStatisticsListener(this.Request, this.JobService, this.Log, this.configuration),
				};

				foreach (ListenerHandlerBase handler in this.handlers)
				{
					handler.RegisterIssue = this.RegisterIssue;
				}

				this.listenerCancellation = new CancellationTokenSource();
				this.listeners = this.handlers.Select(x => new AsperaEventListener(this.listenerCancellation.Token, x)).ToArray();

				// The session's own listener is given with the job, so it sees the session's first events.
				Guid id;
				try
				{
					id = this.faspService.CreateAsperaJob(this.Request, this.listeners[0]);
				}
				catch (Exception)
				{
					// No session to end: only the listeners' loops and the proxy are let go.
					this.listenerCancellation.Cancel();
					this.proxy.Dispose();
					throw;
				}

				this.proxy.AddJobListener(id, this.listeners[1]);
				this.proxy.AddJobListener(id, this.listeners[2]);
				this.proxy.DebugEnabled(this.configuration.FaspDebugEnabled);
				this.sessionId = id;
				// A cancelled job ends without PostExecute: the listeners' loops stop with the session.
				CancellationTokenSource listening = this.listenerCancellation;
				this.cancelRegistration = token.Register(() =>
				{
					this.faspService.CancelJob(id, true, this.listeners[0]);
					listening.Cancel();
				});
				try
				{
					this.SessionHandler.WaitStartJob(token, this.Timeout);
				}
				catch (Exception)
				{
					this.EndSession();
					throw;
				}

				if (this.SessionHandler.ErrorMessage != null)
				{
					this.EndSession();
					this.ThrowSessionError();
				}
			}
		}

		private void ThrowSessionError()
		{
			throw new TransferException(this.SessionHandler.ErrorMessage, this.SessionHandler.GetTransferStatus() == TransferStatus.Fatal);
		}

		private void EndSession()
		{
			lock (this.syncRoot)
			{
				if (this.sessionId == Guid.Empty)
				{
					return;
				}

				this.cancelRegistration.Dispose();
				if (this.faspService.JobExists(this.sessionId))
				{
					// A cancel has already removed the session otherwise.
					this.proxy.RemoveJobListener(this.sessionId, this.listeners[1]);
					this.proxy.RemoveJobListener(this.sessionId, this.listeners[2]);
					this.faspService.RemoveJob(this.sessionId, this.listeners[0]);
				}

				this.listenerCancellation.Cancel();
				foreach (AsperaEventListener listener in this.listeners)
				{
					listener.Dispose();
				}

				foreach (ListenerHandlerBase handler in this.handlers)
				{
					handler.Dispose();
				}

				this.proxy.Dispose();
				this.sessionId = Guid.Empty;
			}
		}
	}
}
