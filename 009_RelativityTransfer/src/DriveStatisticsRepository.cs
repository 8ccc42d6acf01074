namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;

	/// <summary>
	/// Provides services for retrieving statistics about all client machine drives.
	/// </summary>
	internal class DriveStatisticsRepository
	{
		private const string LongPathPrefix = @"\\?\";

		/// <summary>
		/// Gets a list of all drives.
		/// </summary>
		/// <returns>An enumerable list of all drives.</returns>
		public static IEnumerable<DriveStatistics> GetAllDrives()
		{
			var drives = new List<DriveStatistics>();
			foreach (DriveInfo drive in DriveInfo.GetDrives())
			{
				long totalSize = 0;
				long totalFreeSpace = 0;
				// "N/A" marks success. On a caught failure, both sizes stay zero.
				string lastError = "N/A";

				try
				{
					totalSize = drive.TotalSize;
					totalFreeSpace = drive.TotalFreeSpace;
				}
				catch (UnauthorizedAccessException)
				{
					lastError = "Access to the drive information is denied";
				}
				catch (DriveNotFoundException)
				{
					lastError = "The drive is not mapped or does not exist.";
				}
				catch (IOException)
				{
					lastError = "An I/O error occurred (for example, a disk error or a drive was not ready)";
				}
				finally
				{
					// Every drive gets an entry, even when its sizes could not be read.
					drives.Add(new DriveStatistics(drive.DriveType, drive.Name, totalSize, totalFreeSpace, lastError));
				}
			}

			return drives;
		}

		/// <summary>
		/// Gets the available free space on the drive containing the target path.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <param name="freeFraction">The percentage of free space available.</param>
		/// <returns>The number of bytes free, or <see cref="long.MaxValue"/> if the question could not be answered.</returns>
		public static long GetAvailableFreeSpace(string path, out float freeFraction)
		{
			// This pairs with the long.MaxValue results below, so an unknown answer reports the
			// drive as entirely free.
			freeFraction = 1.0f;

			// If we throw an exception here the client will retry and waste quite a bit of time, which can
			// affect performance badly. The client will recover if there are hard failures from other APIs
			// (like directory not being found when attempting to create the directory, etc.).
			if (string.IsNullOrEmpty(path))
			{
				return long.MaxValue;
			}

			// Strips the long-path prefix so GetPathRoot sees a normal path. For example,
			// \\?\C:\data\x becomes C:\data\x, whose root is C:\.
			string resolvedPath = IsLongPath(path) ? path.Substring(LongPathPrefix.Length) : path;
			if (string.IsNullOrEmpty(resolvedPath))
			{
				return long.MaxValue;
			}

			string drive = Path.GetPathRoot(resolvedPath);
			if (string.IsNullOrEmpty(drive))
			{
				return long.MaxValue;
			}

			// The root is matched case-insensitively against drive names such as C:\.
			DriveInfo driveInfo = DriveInfo.GetDrives().FirstOrDefault(x => x.Name.Equals(drive, StringComparison.OrdinalIgnoreCase));
			if (driveInfo == null)
			{
				return long.MaxValue;
			}

			// This is a fraction from 0 to 1, not a percentage, and uses the space available to
			// the current user. For example, 40 GB available of 200 GB gives 0.2.
			try
			{
				freeFraction = (float)driveInfo.AvailableFreeSpace / (float)driveInfo.TotalSize;
				return driveInfo.AvailableFreeSpace;
			}
			catch (IOException)
			{
				freeFraction = 1.0f;
				return long.MaxValue;
			}
		}

		/// <summary>
		/// Determines whether the specified path is a long path.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns><c>true</c> if the path is a long path; otherwise, <c>false</c>.</returns>
		private static bool IsLongPath(string path)
		{
			return path.StartsWith(LongPathPrefix);
		}
	}
}
