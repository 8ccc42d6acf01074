using System;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Represents the specification for file sink configuration.
	/// </summary>
	[Serializable]
	public class FileSinkConfig : Sink
	{
		/// <summary>
		/// The default maximum log file (rolling) size in MB
		/// </summary>
		public const int MAX_FILE_SIZE_MB_DEFAULT = 1000;

		/// <summary>
		/// Create an instance of new <see cref="FileSinkConfig"/>
		/// </summary>
		/// <param name="name">Name of the sink</param>
		/// <param name="logFileLocation">Location of the log file</param>
		/// <param name="maxFileSizeInMB">Maximum size of the log file (in Megabytes)</param>
		public FileSinkConfig(string name, string logFileLocation, int maxFileSizeInMB = MAX_FILE_SIZE_MB_DEFAULT) : base(name)
		{
			// An empty path is rejected as well as null, though both raise ArgumentNullException
			// under the LOG_FILE_LOCATION key.
			if (string.IsNullOrEmpty(logFileLocation)) {
				throw new ArgumentNullException(ConfigConstants.LOG_FILE_LOCATION);
			}

			this.LogFileLocation = logFileLocation;
			// The size is stored as given, with no range check; it defaults to 1000 MB when
			// omitted.
			this.MaxFileSizeInMB = maxFileSizeInMB;
		}

		/// <summary>
		/// Gets the location of the log file
		/// </summary>
		public string LogFileLocation { get; private set; }

		/// <summary>
		/// Gets the maximum size of the log file (in Megabytes)
		/// </summary>
		public int MaxFileSizeInMB { get; private set; }

		/// <summary>
		/// Determines whether the specified <see cref="T:System.Object" /> is equal to the current <see cref="T:System.Object" />.
		/// </summary>
		/// <param name="obj">The object to compare with the current object.</param>
		/// <returns>
		///   <c>true</c> if the specified <see cref="T:System.Object" /> is equal to the current <see cref="T:System.Object" />; otherwise, <c>false</c>.
		/// </returns>
		public override bool Equals(object obj) 
		{
			bool sinkConfigsAreEqual = true;
			var config = obj as FileSinkConfig;
			
			if (config == null)
			{
				sinkConfigsAreEqual = false;
			}
			else 
			{
				// The path is compared ordinally through the invariant culture with case kept, so
				// "C:\Logs" and "c:\logs" count as different sinks.
				sinkConfigsAreEqual = string.Equals(this.Name, config.Name, StringComparison.InvariantCulture) && 
											string.Equals(this.LogFileLocation, config.LogFileLocation, StringComparison.InvariantCulture) && 
											this.MaxFileSizeInMB == config.MaxFileSizeInMB;
			}

			return sinkConfigsAreEqual;
		}

		/// <summary>
		/// Serves as a hash function for a particular type. 
		/// </summary>
		/// <returns>A hash code for the current <see cref="T:System.Object" />.</returns>
		public override int GetHashCode()
		{
			unchecked
			{
				var hashCode = this.Name == null ? 0 : this.Name.GetHashCode();
				hashCode = (hashCode * 397) ^ (this.LogFileLocation == null ? 0 : this.LogFileLocation.GetHashCode());
				// The int size is XORed in directly. For example, with Name and path hashes of 0
				// and a size of 1000, the result is 1000.
				hashCode = (hashCode * 397) ^ (this.MaxFileSizeInMB);
				return hashCode;
			}
		}
	}
}
