namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a report that has storage information of Relativity SQL Server instance.
	/// </summary>
#pragma warning disable SA1649 // File name must match first type name
	public class BcpStorageReport
#pragma warning restore SA1649 // File name must match first type name
	{
		internal BcpStorageReport()
		{
			// Starts with an empty drive name and zero sizes until the report is filled in.
			this.DriveName = string.Empty;
			this.TotalAvailableBytes = 0L;
			this.TotalBytes = 0L;
			this.TotalUsedBytes = 0L;
		}
		/// <summary>
		/// Gets or sets the name of Relativity SQL Server logical device (Drive letter).
		/// </summary>
		public string DriveName { get; set; }

		/// <summary>
		/// Gets or sets the value that specifies total free space in bytes on a logical device of Relativity SQL Server instance.
		/// </summary>
		public long TotalAvailableBytes { get; set; }

		/// <summary>
		/// Gets or sets the value that specifies the space of a logical device (typically a drive) in bytes of Relativity SQL Server instance.
		/// </summary>
		public long TotalBytes { get; set; }

		/// <summary>
		/// Gets or sets the value that specifies total used space in bytes on a logical device of Relativity SQL Server instance.
		/// </summary>
		public long TotalUsedBytes { get; set; }
	}
}
