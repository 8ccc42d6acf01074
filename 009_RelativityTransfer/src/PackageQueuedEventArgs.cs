namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Raised by an <see cref="IPackageLibrary"/> when a package file is queued for transfer.
	/// </summary>
	public class PackageQueuedEventArgs : EventArgs
	{
		public PackageQueuedEventArgs(string packageFile)
		{
			this.PackageFile = packageFile;
		}

		public string PackageFile { get; }
	}
}
