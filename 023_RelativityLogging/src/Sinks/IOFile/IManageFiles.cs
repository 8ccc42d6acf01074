using System.IO;

namespace Relativity.Logging.Sinks.IOFile
{
	/// <summary>
	/// Picks and opens the file that the shared file sink writes its next batch to.
	/// </summary>
	public interface IManageFiles
	{
		StreamWriter GetFileStream();
	}
}
