namespace Relativity.Transfer
{
	using System.IO;

	/// <summary>
	/// Represents information about a drive.
	/// </summary>
	internal class DriveStatistics
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DriveStatistics" /> class.
		/// </summary>
		/// <param name="driveType">The drive type.</param>
		/// <param name="driveName">The drive name.</param>
		/// <param name="totalSpace">The total space.</param>
		/// <param name="totalFreeSpace">The total free space.</param>
		/// <param name="errorMessage">The error message.</param>
		public DriveStatistics(DriveType driveType, string driveName, long totalSpace, long totalFreeSpace, string errorMessage)
		{
			// Values are stored as given. ErrorMessage is "N/A" when the sizes were read
			// successfully.
			this.DriveType = driveType;
			this.Name = driveName;
			this.TotalSpace = totalSpace;
			this.TotalFreeSpace = totalFreeSpace;
			this.ErrorMessage = errorMessage;
		}

		/// <summary>
		/// Gets the drive type.
		/// </summary>
		public DriveType DriveType { get; }

		/// <summary>
		/// Gets the name of the drive.
		/// </summary>
		public string Name { get; }

		/// <summary>
		/// Gets the drive's error message.
		/// </summary>
		public string ErrorMessage { get; }

		/// <summary>
		/// Gets the total drive space.
		/// </summary>
		public long TotalSpace { get; }

		/// <summary>
		/// Gets the total free drive space.
		/// </summary>
		public long TotalFreeSpace { get; }

		/// <summary>
		/// Gets the total free drive space as a percentage.
		/// </summary>
		public double TotalFreePercent
		{
			get
			{
				// This is double division: 25 GB free of 100 GB gives 25.0. A zero TotalSpace, as
				// left when the repository could not read the drive, gives NaN or infinity instead
				// of an exception.
				return (double)this.TotalFreeSpace / (double)this.TotalSpace * 100.0d;
			}
		}
	}
}
