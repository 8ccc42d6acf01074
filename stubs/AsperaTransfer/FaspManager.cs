// Stand-in for the FASP transfer SDK's manager (Aspera.Transfer's FaspManager, not served): the members
// part 002 calls. Each session runs on its own thread and copies its files between folders of this
// machine (the remote side is a folder named by a file: URL), raising the events a listener expects.
namespace Aspera.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>Starts and controls the sessions of this process.</summary>
	public class FaspManager
	{
		private static readonly object SyncRoot = new object();
		private static FaspManager instance;
		private readonly Dictionary<string, FaspSession> sessions = new Dictionary<string, FaspSession>();

		private FaspManager()
		{
			this.AutoRemoveCompletedTransferReferences = true;
		}

		/// <summary>Gets or sets whether a session is forgotten as soon as it ends.</summary>
		public bool AutoRemoveCompletedTransferReferences { get; set; }

		/// <summary>Gets whether the sessions write each event they raise into their log (enableFaspDebug).</summary>
		internal bool DebugEnabled { get; private set; }

		public static FaspManager getInstance()
		{
			lock (SyncRoot)
			{
				return instance ?? (instance = new FaspManager());
			}
		}

		public string startTransfer(JobOrder order, Guid jobId, int retryCount, FileTransferListener listener)
		{
			if (order == null)
			{
				throw new FaspManagerException("The job order is missing.");
			}

			FaspSession session = new FaspSession(this, Guid.NewGuid().ToString(), order, listener);
			lock (SyncRoot)
			{
				this.sessions.Add(session.Id, session);
			}

			session.Start();
			return session.Id;
		}

		public void addJobListener(string sessionId, FileTransferListener listener)
		{
			this.GetSession(sessionId).AddListener(listener);
		}

		public void removeJobListener(string sessionId, FileTransferListener listener)
		{
			this.GetSession(sessionId).RemoveListener(listener);
		}

		public void addSource(string sessionId, string source, string target)
		{
			this.GetSession(sessionId).Add(source, target);
		}

		public void lockPersistentSession(string sessionId)
		{
			this.GetSession(sessionId).Lock();
		}

		public void cancelTransfer(string sessionId)
		{
			this.GetSession(sessionId).Cancel();
		}

		public void terminateTransfer(string sessionId)
		{
			this.GetSession(sessionId).Cancel();
		}

		public void enableFaspDebug(bool value)
		{
			this.DebugEnabled = value;
		}

		public List<string> getSessionIDList()
		{
			lock (SyncRoot)
			{
				return this.sessions.Keys.ToList();
			}
		}

		public SessionStats getSessionStats(string sessionId)
		{
			return this.GetSession(sessionId).GetStats();
		}

		public void removeTransferReference(string sessionId)
		{
			FaspSession session = this.GetSession(sessionId);
			session.Cancel();
			this.Forget(session);
		}

		public void setRate(string sessionId, int targetRateKbps, int minRateKbps, Policy policy)
		{
			this.GetSession(sessionId).SetRate(targetRateKbps, minRateKbps, policy);
		}

		internal void Ended(FaspSession session)
		{
			if (this.AutoRemoveCompletedTransferReferences)
			{
				this.Forget(session);
			}
		}

		private void Forget(FaspSession session)
		{
			lock (SyncRoot)
			{
				this.sessions.Remove(session.Id);
			}
		}

		private FaspSession GetSession(string sessionId)
		{
			lock (SyncRoot)
			{
				FaspSession session;
				if (sessionId == null || !this.sessions.TryGetValue(sessionId, out session))
				{
					throw new FaspManagerException($"The session '{sessionId}' does not exist.");
				}

				return session;
			}
		}
	}
}
