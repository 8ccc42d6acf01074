using System;

namespace Relativity.Logging.Tools.Watcher
{
	/// <summary>
	/// Tells when the config file changes.
	/// </summary>
	public interface IWatcherConfigFile : IDisposable
	{
		void SetWatcher(string configPath, Action onChanged);
	}
}
