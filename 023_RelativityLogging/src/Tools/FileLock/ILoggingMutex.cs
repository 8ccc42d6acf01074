using System;

namespace Relativity.Logging.Tools.FileLock
{
	/// <summary>
	/// A lock shared by every process that uses the same file.
	/// </summary>
	public interface ILoggingMutex : IDisposable
	{
		void UseLock(Func<bool> useFile);
	}
}
