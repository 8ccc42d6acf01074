/*
 * Gathers the fixed text used to load logging configuration: XML node paths and attribute names,
 * sink type keys, SQL queries against eddsdbo tables, error and status messages, and polling
 * defaults. Several messages and one query carry a {0} placeholder that must be filled by string
 * formatting before use. The one method, GetStaggeredValue, draws a random offset from the stagger
 * bounds declared here. Every member is static, so callers share them without creating an
 * instance.
 */
using System;

namespace Relativity.Logging
{
	internal static class ConfigConstants
	{
		#region XML Constants
		public static readonly string MAIN_NODE = "kCuraLogging";
		/// <summary>
		/// Static readonly fields are initialized in textual order, so MAIN_NODE must stay above
		/// these paths; if it were moved below, concatenating its null value would give just
		/// "/rules", "/configuration" and "/sinks".
		/// </summary>
		public static readonly string RULES_NODE = MAIN_NODE + "/rules";
		public static readonly string CONFIGURATION_NODE = MAIN_NODE + "/configuration";
		public static readonly string SINKS_NODE = MAIN_NODE + "/sinks";
		/// <summary>
		/// INVALID_MASTER_LOGGING_CONFIGURATION names this as an attribute on the kCuraLogging
		/// node.
		/// </summary>
		public static readonly string MASTER_LOGGING_CONFIGURATION = "masterLoggingConfiguration";
		/// <summary>
		/// INVALID_ENABLED_ATTRIBUTE ties this attribute to the rules node, with logging disabled
		/// when it is missing or corrupted.
		/// </summary>
		public static readonly string ENABLED = "enabled";
		public static readonly string SYSTEM = "system";
		public static readonly string SUB_SYSTEM = "subSystem";
		public static readonly string APPLICATION = "application";
		public static readonly string LOGGING_LEVEL = "loggingLevel";
		public static readonly string LOGGING_ENABLED = "loggingEnabled";
		public static readonly string POLLING_INTERVAL = "pollingInterval";
		public static readonly string NAME = "name";
		public static readonly string LOG_FILE_LOCATION = "logFileLocation";
		public static readonly string MAX_FILE_SIZE_IN_MB = "maxFileSizeInMB";
		public static readonly string CONNECTION_STRING = "connectionString";
		public static readonly string TABLE_NAME = "tableName";
		public static readonly string DATA_GRID_END_POINT = "dataGridEndPoint";
		public static readonly string LOGENTRIES_TOKEN = "logentriesToken";
		public static readonly string SINK = "sink";
		public static readonly string TCP_HOST = "host";
		public static readonly string TCP_PORT = "port";
		public static readonly string SPLUNK_COLLECTOR_URL = "collectorUrl";
		public static readonly string SPLUNK_COLLECTOR_HEC_TOKEN = "hecToken";
		#endregion

		#region Constant Strings
		public const string ASTERISK = "*";
		/// <summary>
		/// These lowercase sink keys are const, so their values are copied into each calling
		/// assembly at compile time; changing one requires rebuilding callers.
		/// </summary>
		public const string FILE_SINK = "filesink";
		public const string EDDS_LOG_SINK = "eddslogsink";
		public const string SQL_SINK = "sqlsink";
		public const string DATA_GRID_SINK = "datagridsink";
		public const string LOGENTRIES_SINK = "logentriessink";
		public const string RELATIVITY_HTTP_SINK = "relativityhttpsink";
		public const string SEQ_SINK = "seqsink";
		public const string TCP_SINK = "tcpsink";
		public const string SPLUNK_SINK = "splunksink";
		public const string MEMORY_SINK = "memorysink";
		public const string CONNECTION_FAILED = "Database Connection Failed.";
		/// <summary>
		/// The {0} slot takes extra detail through string formatting; without it the text is still
		/// a valid format string.
		/// </summary>
		public const string CONNECTION_STRING_FAILED = "Database Connection String was an incorrect format. This logger will not have a database reader. {0}";
		public const string COMMA = ",";
		#endregion

		#region Queries
		public const string SELECT_TRACKER = "SELECT TOP 1 [LastUpdated] FROM [eddsdbo].[Tracker]";
		/// <summary>
		/// A NULL column acts as a wildcard, so a row with only Application set matches every
		/// machine, system and subsystem for that application. Among all matching rows, TOP 1 with
		/// ORDER BY [Order] ASC keeps the one with the lowest Order. The four @ parameters must all
		/// be supplied.
		/// </summary>
		public const string SELECT_LOGGING_ENABLED = "SELECT TOP 1 [LoggingEnabled] FROM [eddsdbo].[Configuration] WHERE ([MachineName] IS NULL OR [MachineName] = @MachineName) AND ([System] IS NULL OR [System] = @System) AND ([SubSystem] IS NULL OR [SubSystem] = @SubSystem) AND ([Application] IS NULL OR [Application] = @Application) ORDER BY [Order] ASC";
		public const string SELECT_POLLING_INTERVAL = "SELECT TOP 1 [PollingInterval] FROM [eddsdbo].[Configuration] WHERE ([MachineName] IS NULL OR [MachineName] = @MachineName) AND ([System] IS NULL OR [System] = @System) AND ([SubSystem] IS NULL OR [SubSystem] = @SubSystem) AND ([Application] IS NULL OR [Application] = @Application) ORDER BY [Order] ASC";
		public const string SELECT_SINKS = "SELECT [Name], [TypeID], [Data] FROM [eddsdbo].[Sink]";
		/// <summary>
		/// Unlike the configuration queries, this one has no TOP or ORDER BY, so it returns every
		/// matching rule in whatever order the server gives.
		/// </summary>
		public const string SELECT_RULE = "SELECT [ID], [Order], [LoggingLevel] FROM [eddsdbo].[Rule] WHERE ([MachineName] IS NULL OR [MachineName] = @MachineName) AND ([System] IS NULL OR [System] = @System) AND ([SubSystem] IS NULL OR [SubSystem] = @SubSystem) AND ([Application] IS NULL OR [Application] = @Application)";
		public const string SELECT_ALL_RULES = "SELECT [ID], [Order], [Machinename], [System], [SubSystem], [Application], [LoggingLevel] FROM [eddsdbo].[Rule]";
		public const string SELECT_ALL_CONFIGURATION = "SELECT [ID], [Order], [Machinename], [System], [SubSystem], [Application], [LoggingEnabled], [PollingInterval] FROM [eddsdbo].[Configuration]";
		/// <summary>
		/// {0} is replaced as text, not as a parameter, so it must hold a ready list of IDs such as
		/// "1,2,3".
		/// </summary>
		public const string SELECT_RULESINK = "SELECT [ID], [Name] FROM [eddsdbo].[RuleSink] WHERE [ID] IN ({0})";
		public const string LOGGING_DATABASE_NAME = "EDDSLogging";
		#endregion

		#region XML Parsing
		public const string NULL_FILE_READ = "\0\0\0";
		public const string UNKNOWN = "Unknown";
		public const string INVALID_XML = "Invalid XML. The configuration is not able to be read. Reverting to previous configuration if it existed.";
		public const string INVALID_ENABLED_ATTRIBUTE = "The Rules node attribute 'enabled' is corrupted or missing. Logging Disabled.";
		public const string ERROR_READING_SINK = "Error reading sink {0}. Sink ignored.";
		public const char SEMICOLON = ';';
		public const string ERROR_PARSING_RULE = "Error Parsing Rule {0}.";
		public const string ERROR_PARSING_CONFIGURATION = "Error Parsing Configuration {0}.";
		public const string ERROR_POPULATING_CONFIGURATION = "Error Populating Configuration {0}.";
		public const string ERROR_READING_CONFIGURATIONS = "An error occured while attempting to read configurations.";
		public const string ERROR_READING_FILE = "An error occured while attempting to read a file.";
		public const string ERROR_READING_RULES = "An error occured while attempting to read rules.";
		public const string ERROR_READING_SINKS = "An error occured while attempting to read sinks.";
		public const string ERROR_READING_CONNECTION = "An error occured while attempting to retrieve connection status.";
		public const string INVALID_MASTER_LOGGING_CONFIGURATION = "The node kCuraLogging attribute masterLoggingConfiguration is missing or malformed.";
		/// <summary>
		/// The embedded \n characters break the message over several lines around the exception
		/// text placed in {0}.
		/// </summary>
		public const string FAILED_TO_OPEN_AND_READ = "Configuration file was found but failed to open and read. \n Exception: \n {0}";
		#endregion

		#region Default Values
		public const int DEFAULT_CONFIGURATION_POLLING_INTERVAL = 30;
		/// <summary>
		/// Together with the maximum below, this bounds the offset GetStaggeredValue returns.
		/// </summary>
		public const int DEFAULT_MIN_TIMER_STAGGER_SECONDS = 0;
		public const int DEFAULT_MAX_TIMER_STAGGER_SECONDS = 11;
		#endregion

		/// <summary>
		/// Random.Next excludes its upper bound, so with bounds 0 and 11 the result is a whole
		/// number from 0 to 10. Each call seeds a new Random from a fresh Guid's hash code.
		/// Instances created at nearly the same moment therefore do not share a seed, as they could
		/// with time-based seeding, and their polling stays spread apart.
		/// </summary>
		public static int GetStaggeredValue()
		{
			//Stagger the polling times across multiple instances, particularly for webpages
			Guid staggerValueSeed = Guid.NewGuid();
			return new Random(staggerValueSeed.GetHashCode()).Next(ConfigConstants.DEFAULT_MIN_TIMER_STAGGER_SECONDS,
				ConfigConstants.DEFAULT_MAX_TIMER_STAGGER_SECONDS);
		}

		#region Log Queries
		public static readonly string MACHINE_NAME_CAPS = "MachineName";
		public static readonly string SYSTEM_CAPS = "System";
		public static readonly string SUB_SYSTEM_CAPS = "SubSystem";
		public static readonly string APPLICATION_CAPS = "Application";
		public static readonly string NAME_CAPS = "Name";
		public static readonly string ID_CAPS = "ID";
		public static readonly string RULE_ID_CAPS = "RuleID";
		public static readonly string CONFIGURATION_ID_CAPS = "ConfigurationID";
		public static readonly string SEMICOLON_DELIM_LIST_OF_SINK_NAMES_CAPS = "SemicolonDelimitedListOfSinkNames";
		public static readonly string LOGGING_LEVEL_CAPS = "LoggingLevel";
		public static readonly string LOGGING_ENABLED_CAPS = "LoggingEnabled";
		public static readonly string POLLING_INTERVAL_CAPS = "PollingInterval";
		public static readonly string ORDER_CAPS = "Order";
		public static readonly string DATA_CAPS = "Data";
		public static readonly string TYPE_ID_CAPS = "TypeID";
		public static readonly string LOG_FILE_LOCATION_CAPS = "LogFileLocation";
		/// <summary>
		/// This value keeps its leading "@", unlike the other names in this region.
		/// </summary>
		public static readonly string MAX_FILE_SIZE_MB_CAPS = "@MaxFileSizeInMB";
		public static readonly string DATAGRID_ENDPOINT_CAPS = "DataGridEndPoint";
		public static readonly string CONNECTION_STRING_CAPS = "ConnectionString";
		public static readonly string TABLE_NAME_CAPS = "TableName";
		public static readonly string SINK_TYPE_ID_CAPS = "SinkTypeID";
		/// <summary>
		/// These two names key the batch size and wait period, the latter in seconds as its value
		/// states.
		/// </summary>
		public static readonly string PERIODIC_BATCHING_BATCHSIZE_LIMIT = "BatchSizeLimit";
		public static readonly string PERIODIC_BATCHING_WAIT_PERIOD_SECONDS = "WaitPeriodSeconds";
		/// <summary>
		/// The {0} slot receives detail about the failed update through string formatting.
		/// </summary>
		public static readonly string PERIODIC_UPDATE_FAILED = "Periodic update failed. {0}";
		#endregion


	}
};
