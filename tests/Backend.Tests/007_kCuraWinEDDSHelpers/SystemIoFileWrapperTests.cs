using System.IO;
using kCura.WinEDDS.Helpers;
using Xunit;

namespace Backend.Tests.WinEDDSHelpers
{
	public class SystemIoFileWrapperTests
	{
		// W1: the file wrapper checks files on disk and handles extensions.
		[Fact]
		public void Wrapper_checks_files_and_extensions()
		{
			ISystemIoFileWrapper files = new SystemIoFileWrapper();
			var path = Path.GetTempFileName();
			Assert.True(files.Exists(path));
			File.Delete(path);
			Assert.False(files.Exists(path));
			Assert.False(files.Exists(null));
			Assert.Equal(".txt", files.GetExtension(files.ChangeExtension(path, "txt")));
		}
	}
}
