namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Provides path enumeration statistics.
	/// </summary>
	public class EnumeratedPathsEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="EnumeratedPathsEventArgs" /> class.
		/// </summary>
		/// <param name="directories">The total directories in the client path.</param>
		/// <param name="bytes">The total data bytes in the client path.</param>
		/// <param name="files">The total files in the client path.</param>
		/// <param name="pathErrors">The total number of errors that occurred enumerating client paths.</param>
		/// <param name="searchRateFps">The path enumeration rate in files per second.</param>
		public EnumeratedPathsEventArgs(int directories, long bytes, long files, long pathErrors, double searchRateFps)
		{
			// All values are taken as given; the search rate is not recomputed from the totals.
			// Directories is an int, while the other counts are long.
			this.TotalBytes = bytes;
			this.TotalDirectories = directories;
			this.TotalFiles = files;
			this.TotalPathErrors = pathErrors;
			this.SearchRateFps = searchRateFps;
		}

		/// <summary>
		/// Gets the path search rate in files per second.
		/// </summary>
		public double SearchRateFps { get; }

		/// <summary>
		/// Gets the total number of client path errors detected during enumeration.
		/// </summary>
		public long TotalPathErrors { get; }

		/// <summary>
		/// Gets the total bytes for all enumerated client paths.
		/// </summary>
		public long TotalBytes { get; }

		/// <summary>
		/// Gets the total number of directory paths found for all enumerated client paths.
		/// </summary>
		public int TotalDirectories { get; }

		/// <summary>
		/// Gets the total number of files found for all enumerated client paths.
		/// </summary>
		public long TotalFiles { get; }
	}
}
