using System;
using System.IO;
using System.Threading;

namespace Relativity.Logging.Tools.Watcher
{
	/// <summary>
	/// This will watch a configuration file for any changes and notify when there is a change.
	/// </summary>
	internal class ConfigFileWatcher : IWatcherConfigFile
	{
		/// <summary>
		/// The base watcher which provides the file watching mechanism
		/// </summary>
		private FileSystemWatcher _watcher;
		/// <summary>
		/// The last write time that was handled. FileSystemWatcher often raises several Changed
		/// events for one save; events with the same timestamp are dropped, so onChanged runs once
		/// per distinct write time.
		/// </summary>
		private DateTime _lastRead = DateTime.MinValue;
		/// <summary>
		/// Static, so the single-thread section covers every watcher instance, not just this one.
		/// </summary>
		private static object _locker = new object();

		/// <summary>
		/// When the specified configuration file changes, run the delegate
		/// </summary>
		/// <param name="configPath">The path of the configuration file to be watched</param>
		/// <param name="onChanged">This action will execute when notified of a configuration change.</param>
		public void SetWatcher(string configPath, Action onChanged)
		{
			//the file watcher works on directory and not files
			_watcher = new FileSystemWatcher();
			_watcher.Path = Path.GetDirectoryName(configPath);

			//sets the Notify filter.
			_watcher.NotifyFilter = NotifyFilters.LastWrite;
			_watcher.Filter = Path.GetFileName(configPath);

			//wire up events
			_watcher.Changed += (s, e) =>
				{
					try
					{
						//stagger access to the configuration to reduce the chance of 2 threads accessing the configuration file at the same time
						Thread.Sleep(DateTime.Now.Millisecond % 10);
						lock (_locker)
						{
							//Only run this set of code in 1 thread because
							//1) The Filepath is not guaranteed.
							//2) Other logic prevents more than one change an update no more than once (see ConfigChanged event in ChannelManager)
							var when = File.GetLastWriteTime(e.FullPath);
							if (when != _lastRead)
							{
								_lastRead = when;
								onChanged();
							}
						}

					}
					catch (Exception ex)
					{
						// Exceptions are swallowed here, because an exception thrown from a
						// watcher event thread would otherwise go unhandled.
						InternalLogger.Write("OnFileChanged event threw an exception: " + ex.Message + " | " + ex.StackTrace);
					}
				};

			// Set last, so no event fires before the path, filter and handler are all in place.
			_watcher.EnableRaisingEvents = true;
		}

		/// <summary>
		/// Because <see cref="IWatcherConfigFile"/> implements <see cref="IDisposable"/>. dispose the watcher when done (i.e. when the object is destroyed).
		/// </summary>
		public void Dispose()
		{
			_watcher.Dispose();
		}
	}
}
