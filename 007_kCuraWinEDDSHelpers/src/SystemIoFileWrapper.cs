/*
 * Forwards each interface call unchanged to the static File and Path methods of System.IO.
 */
using System.IO;

namespace kCura.WinEDDS.Helpers
{
	public class SystemIoFileWrapper : ISystemIoFileWrapper
	{
		public SystemIoFileWrapper()
		{
		}

		public bool Exists(string path)
		{
			return File.Exists(path);
		}


		/// <summary>
		/// Only builds a new path string, so nothing on disk is renamed or checked.
		/// </summary>
		public string ChangeExtension(string path, string extension)
		{
			return Path.ChangeExtension(path, extension);
		}

		public string GetExtension(string path)
		{
			return Path.GetExtension(path);
		}
	}
}
