/*
 * Interface for checking whether a file exists and for reading or replacing a path's extension.
 */
namespace kCura.WinEDDS.Helpers
{
	public interface ISystemIoFileWrapper
	{
		bool Exists(string path);
		string ChangeExtension(string path, string extension);
		string GetExtension(string path);
	}
}
