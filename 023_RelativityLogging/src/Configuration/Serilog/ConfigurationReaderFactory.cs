/*
 * Picks a configuration reader from two logger options: the connection string and the
 * configuration file location. If neither is set, it returns a NullReader. If only the connection
 * string is set, it returns an EDDSReader, or a NullReader when that reader's connection is
 * unhealthy. If only the file location is set, it returns a LocalFile when the file exists. If
 * both are set, it returns a FailOverReader. Existing Instance readers are reused before new ones
 * are built.
 */
namespace Relativity.Logging.Configuration.Serilog
{
	using Relativity.Logging.Configuration.ConfigReaders;
	using Relativity.Logging.Configuration.EDDS;
	using Relativity.Logging.Tools.ExceptionHandlers;

	/// <summary>
	/// Factory to return the best IReadConfiguration class that can be read
	/// </summary>
	public class ConfigurationReaderFactory : ICreateConfigurationReader
	{
		/// <inheritdoc />
		public IReadConfiguration GetReader(LoggerOptions options)
		{
			// Both readers stay null unless their option is non-empty, and later branches only
			// pass one on when its option is set.
			DatabaseReader databaseReader = null;
			ConfigFileReader fileReader = null;

			if (!string.IsNullOrEmpty(options.ConnectionString))
			{
				databaseReader = DatabaseReader.Instance ?? new DatabaseReader(options);
			}

			if (!string.IsNullOrEmpty(options.ConfigurationFileLocation))
			{
				fileReader = ConfigFileReader.Instance ?? new ConfigFileReader(options);
			}

			IReadConfiguration reader = null;

			if (string.IsNullOrEmpty(options.ConnectionString) && string.IsNullOrEmpty(options.ConfigurationFileLocation))
			{
				reader = this.SetNullReader();
			}
			else if (string.IsNullOrEmpty(options.ConfigurationFileLocation))
			{
				reader = this.SetEDDSReader(options, databaseReader);

				// The cast holds because SetEDDSReader always returns an EDDSReader.
				if (!((EDDSReader)reader).IsConnectionHealthy)
				{
					reader = this.SetNullReader();
				}
			}
			else if (string.IsNullOrEmpty(options.ConnectionString))
			{
				reader = this.SetFileReader(options, fileReader);
			}
			else
			{
				reader = this.SetFailOverReader(options, fileReader, databaseReader);
			}

			return reader;
		}

		private IReadConfiguration SetNullReader()
		{
			return new NullReader();
		}

		private IReadConfiguration SetFailOverReader(LoggerOptions options, ConfigFileReader fileReader, DatabaseReader databaseReader)
		{
			// Only the file reader is wrapped in an exception handler here; the database reader
			// goes to FailOverReader as is.
			var configFileExceptionHandler = new ConfigFileExceptionHandler(fileReader);
			return new FailOverReader(options, configFileExceptionHandler, databaseReader);
		}

		private IReadConfiguration SetEDDSReader(LoggerOptions options, DatabaseReader databaseReader)
		{
			var databaseExceptionHandler = new DatabaseExceptionHandler(databaseReader);
			return new EDDSReader(options, databaseExceptionHandler);
		}

		private IReadConfiguration SetFileReader(LoggerOptions options, ConfigFileReader fileReader)
		{
			// When ValidateConfigExists returns false, a NullReader is returned instead of a
			// LocalFile.
			return ConfigFileValidator.ValidateConfigExists(options.ConfigurationFileLocation) ? new LocalFile(options, new ConfigFileExceptionHandler(fileReader)) : this.SetNullReader();
		}
	}
}
