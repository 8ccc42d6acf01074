// Stand-in for the FASP transfer SDK's sessions (Aspera.Transfer, not served): one job order carried
// out by copying files between folders of this machine, raising the SDK's events as it goes. The error
// codes are the engine's (1 generic, 4 no such file, 5 no permissions, 6 not a directory, 14 connection,
// 19 authentication, 28 user cancel, 35 disk read, 36 disk write).
namespace Aspera.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;

	internal class FaspSession
	{
		private const int GenericFaspProtocolError = 1;
		private const int NoSuchFileError = 4;
		private const int NoPermissionsError = 5;
		private const int NotDirectoryError = 6;
		private const int ConnectionError = 14;
		private const int AuthenticationError = 19;
		private const int UserCancelError = 28;
		private const int DiskReadError = 35;
		private const int DiskWriteError = 36;

		private readonly object syncRoot = new object();
		private readonly FaspManager manager;
		private readonly JobOrder order;
		private readonly List<FileTransferListener> listeners = new List<FileTransferListener>();
		private readonly BlockingCollection<KeyValuePair<string, string>> queue = new BlockingCollection<KeyValuePair<string, string>>();
		private readonly CancellationTokenSource cancellation = new CancellationTokenSource();
		private readonly Stopwatch elapsed = new Stopwatch();
		private readonly SessionStats stats;
		private string remoteRoot;
		private bool ended;

		public FaspSession(FaspManager manager, string id, JobOrder order, FileTransferListener listener)
		{
			this.manager = manager;
			this.Id = id;
			this.order = order;
			this.stats = new SessionStats { SessionId = id, State = SessionState.Submitted };
			if (listener != null)
			{
				this.listeners.Add(listener);
			}

			// The files given with the order go first; a persistent session takes more through Add.
			foreach (var path in order.Source.Paths)
			{
				this.Add(path.Key, path.Value ?? Path.GetFileName(path.Key));
			}

			if (!order.Parameters.persist)
			{
				this.queue.CompleteAdding();
			}
		}

		public string Id { get; }

		private RemoteFileLocation Remote => (this.order.Source as RemoteFileLocation) ?? (this.order.Destination as RemoteFileLocation);

		private bool Upload => this.order.Destination is RemoteFileLocation;

		public void Start()
		{
			Task.Factory.StartNew(this.Run, TaskCreationOptions.LongRunning);
		}

		public void AddListener(FileTransferListener listener)
		{
			lock (this.syncRoot)
			{
				this.listeners.Add(listener);
			}
		}

		public void RemoveListener(FileTransferListener listener)
		{
			lock (this.syncRoot)
			{
				this.listeners.Remove(listener);
			}
		}

		public void Add(string source, string target)
		{
			if (string.IsNullOrEmpty(source) || string.IsNullOrEmpty(target))
			{
				throw new FaspManagerException("A source and a target are needed.");
			}

			lock (this.syncRoot)
			{
				if (this.ended)
				{
					throw new FaspManagerException("Transfer already completed.");
				}

				if (this.queue.IsAddingCompleted)
				{
					throw new FaspManagerException("The session is locked and takes no more files.");
				}

				this.queue.Add(new KeyValuePair<string, string>(source, target));
				this.stats.PreCalcTotalFiles++;
			}
		}

		public void Lock()
		{
			lock (this.syncRoot)
			{
				if (this.ended)
				{
					throw new FaspManagerException("Transfer already completed.");
				}

				this.queue.CompleteAdding();
			}
		}

		public void Cancel()
		{
			this.cancellation.Cancel();
		}

		public SessionStats GetStats()
		{
			lock (this.syncRoot)
			{
				this.stats.ElapsedUSec = this.elapsed.ElapsedTicks * 1000000L / Stopwatch.Frequency;
				return this.stats.Copy();
			}
		}

		/// <summary>
		/// Only the order's parameters change, and the copy loop never reads the rates or the
		/// policy, so nothing is throttled. In the SDK, setRate changes the rate of the running
		/// transfer.
		/// </summary>
		public void SetRate(int targetRateKbps, int minRateKbps, Policy policy)
		{
			this.order.Parameters.targetRateKbps = targetRateKbps;
			this.order.Parameters.minimumRateKbps = minRateKbps;
			this.order.Parameters.policy = policy;
		}

		private void Run()
		{
			this.elapsed.Start();
			try
			{
				this.Log($"Session {this.Id} submitted: {(this.Upload ? "upload to" : "download from")} {this.Remote?.Host}");
				this.SetState(SessionState.Connecting);
				this.remoteRoot = this.Remote?.ResolveRoot();
				if (this.remoteRoot == null)
				{
					this.Fail(ConnectionError, $"Unable to connect to the host '{this.Remote?.Host}': it names no folder of this machine.");
					return;
				}

				this.SetState(SessionState.Authenticating);
				RemoteFileLocation remote = this.Remote;
				// Authentication here only checks that a user and a password or an existing key
				// file are given. The passphrase is never read, and no server checks the account,
				// unlike the SDK, whose server rejects a bad sign-in.
				bool keyOk = !string.IsNullOrEmpty(remote.PrivateKeyFile) && File.Exists(remote.PrivateKeyFile);
				if (string.IsNullOrEmpty(remote.User) || (string.IsNullOrEmpty(remote.Password) && !keyOk))
				{
					this.Fail(AuthenticationError, "Authentication failed: no account user name, password or key.");
					return;
				}

				this.SetState(SessionState.Running);
				this.Raise(TransferEvent.Start, null);
				foreach (var path in this.queue.GetConsumingEnumerable(this.cancellation.Token))
				{
					// The host is its folder: once that is gone the connection is lost, as when it names none at the start.
					if (!Directory.Exists(this.remoteRoot))
					{
						this.Fail(ConnectionError, $"Lost the connection to the host '{this.Remote.Host}': its folder is gone.");
						return;
					}

					this.Copy(path.Key, path.Value);
				}

				this.End();
			}
			catch (OperationCanceledException)
			{
				this.End();
			}
			catch (Exception e)
			{
				this.Fail(GenericFaspProtocolError, e.Message);
			}
		}

		private void Copy(string source, string target)
		{
			string sourcePath = this.Upload ? source : RemoteFileLocation.Combine(this.remoteRoot, source);
			string targetPath = this.Upload ? RemoteFileLocation.Combine(this.remoteRoot, target) : target;
			FileStats file = new FileStats { name = source, state = FileState.Preparing };
			if (!File.Exists(sourcePath))
			{
				this.FileFailed(file, NoSuchFileError, $"No such file or directory: {source}");
				return;
			}

			lock (this.syncRoot)
			{
				this.stats.PreCalcTotalBytes += new FileInfo(sourcePath).Length;
			}

			string directory = Path.GetDirectoryName(targetPath);
			if (!Directory.Exists(directory) && !this.order.Parameters.createDirs)
			{
				this.FileFailed(file, NotDirectoryError, $"The target folder does not exist: {directory}");
				return;
			}

			if (File.Exists(targetPath) && !this.Overwrite(sourcePath, targetPath))
			{
				// Without reportSkippedFiles a kept file is reported as a completed one.
				file.state = this.order.Parameters.reportSkippedFiles ? FileState.Skipped : FileState.Completed;
				this.Raise(TransferEvent.File, file);
				return;
			}

			file.state = FileState.Running;
			this.Raise(TransferEvent.Destination, file);
			try
			{
				Directory.CreateDirectory(directory);
				using (FileStream input = new FileStream(sourcePath, FileMode.Open, FileAccess.Read, FileShare.Read))
				using (FileStream output = new FileStream(targetPath, FileMode.Create, FileAccess.Write))
				{
					byte[] buffer = new byte[81920];
					int read;
					while ((read = input.Read(buffer, 0, buffer.Length)) > 0)
					{
						if (this.cancellation.IsCancellationRequested)
						{
							break;
						}

						output.Write(buffer, 0, read);
						file.writtenBytes += read;
						lock (this.syncRoot)
						{
							this.stats.TotalWrittenBytes += read;
						}
					}
				}

				if (this.cancellation.IsCancellationRequested)
				{
					File.Delete(targetPath);
					file.state = FileState.Failed;
					file.errCode = UserCancelError;
					file.errDescription = "Cancelled by the user.";
					this.Raise(TransferEvent.Cancelled, file);
					return;
				}

				if (this.order.Parameters.preserveDates)
				{
					File.SetLastWriteTimeUtc(targetPath, File.GetLastWriteTimeUtc(sourcePath));
				}

				file.state = FileState.Completed;
				lock (this.syncRoot)
				{
					this.stats.FilesComplete++;
				}

				this.Log($"File {source} -> {target}: {file.writtenBytes} bytes");
				this.Raise(TransferEvent.File, file);
			}
			catch (UnauthorizedAccessException e)
			{
				this.FileFailed(file, NoPermissionsError, e.Message);
			}
			catch (IOException e)
			{
				this.FileFailed(file, file.writtenBytes == 0 && !File.Exists(targetPath) ? DiskReadError : DiskWriteError, e.Message);
			}
		}

		private bool Overwrite(string sourcePath, string targetPath)
		{
			FileInfo source = new FileInfo(sourcePath);
			FileInfo target = new FileInfo(targetPath);
			bool different = source.Length != target.Length || source.LastWriteTimeUtc != target.LastWriteTimeUtc;
			bool older = target.LastWriteTimeUtc < source.LastWriteTimeUtc;
			switch (this.order.Parameters.overwritePolicy)
			{
				case OverwritePolicy.NEVER:
					return false;
				case OverwritePolicy.DIFFERENT:
					return different;
				case OverwritePolicy.DIFFERENT_AND_OLDER:
					return different && older;
				case OverwritePolicy.OLDER:
					return older;
				default:
					return true;
			}
		}

		private void FileFailed(FileStats file, int code, string description)
		{
			file.state = FileState.Failed;
			file.errCode = code;
			file.errDescription = description;
			lock (this.syncRoot)
			{
				this.stats.FilesFailed++;
			}

			this.Log($"File {file.name} failed: {code} {description}");
			this.Raise(TransferEvent.FileError, file);
		}

		private void Fail(int code, string description)
		{
			lock (this.syncRoot)
			{
				this.stats.ErrorCode = code;
				this.stats.ErrorDescription = description;
				this.stats.State = SessionState.Error;
				this.ended = true;
			}

			this.Log($"Session {this.Id} failed: {code} {description}");
			this.Raise(TransferEvent.Error, null);
			this.manager.Ended(this);
		}

		private void End()
		{
			lock (this.syncRoot)
			{
				this.stats.State = SessionState.Finished;
				this.ended = true;
			}

			this.Log($"Session {this.Id} finished: {this.stats}");
			this.Raise(TransferEvent.Stop, null);
			this.manager.Ended(this);
		}

		private void SetState(SessionState state)
		{
			lock (this.syncRoot)
			{
				this.stats.State = state;
			}
		}

		private void Raise(TransferEvent transferEvent, FileStats file)
		{
			SessionStats session = this.GetStats();
			FileStats copy = file == null ? null : new FileStats { name = file.name, state = file.state, errCode = file.errCode, errDescription = file.errDescription, writtenBytes = file.writtenBytes };
			FileTransferListener[] targets;
			lock (this.syncRoot)
			{
				targets = this.listeners.ToArray();
			}

			if (this.manager.DebugEnabled)
			{
				this.Log($"Event {transferEvent} {file?.name} {file?.state} ({session.State})");
			}

			foreach (FileTransferListener listener in targets)
			{
				try
				{
					listener.fileSessionEvent(transferEvent, session, copy);
				}
				catch (Exception e)
				{
					this.Log($"A listener failed on {transferEvent}: {e.Message}");
				}
			}
		}

		private void Log(string line)
		{
			// Like the engine, the session writes its log into the parameters' log folder.
			string folder = this.order.Parameters.localLogDir;
			if (string.IsNullOrEmpty(folder) || !Directory.Exists(folder))
			{
				return;
			}

			try
			{
				lock (this.manager)
				{
					File.AppendAllText(Path.Combine(folder, "aspera-scp-transfer.log"), $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} {line}{Environment.NewLine}");
				}
			}
			catch (IOException)
			{
			}
		}
	}
}
