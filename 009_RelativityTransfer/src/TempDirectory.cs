namespace Relativity.Transfer
{
	using System;
	using System.IO;

	/// <summary>
	/// A uniquely named directory under the global temp directory, deleted with its contents on dispose.
	/// </summary>
	public sealed class TempDirectory : IDisposable
	{
		public TempDirectory()
		{
			string root = string.IsNullOrEmpty(GlobalSettings.Instance.TempDirectory)
				? Path.GetTempPath()
				: GlobalSettings.Instance.TempDirectory;
			this.Directory = Path.Combine(root, "RelativityTransfer-" + Guid.NewGuid().ToString("N"));
		}

		public string Directory { get; }

		public void Create()
		{
			System.IO.Directory.CreateDirectory(this.Directory);
		}

		public void Dispose()
		{
			try
			{
				if (System.IO.Directory.Exists(this.Directory))
				{
					System.IO.Directory.Delete(this.Directory, true);
				}
			}
			catch (IOException)
			{
			}
			catch (UnauthorizedAccessException)
			{
			}
		}
	}
}
