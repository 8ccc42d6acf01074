/*
 * Creates SQL Server sinks that write batches of 50 events. One kind targets the fixed
 * RelativityLogs table in the eddsdbo schema, using the logger's connection string. The other kind
 * targets the table, schema and connection named in a SQL sink configuration. Both rely on a table
 * that already exists, because automatic table creation is off.
 */
using Relativity.Logging.Configuration;
using Serilog.Core;
using Serilog.Sinks.MSSqlServer;

namespace Relativity.Logging.Sinks.Factory
{
	public class MSSqlServerSinkFactory
	{
		private static readonly string _DEFAULT_SCHEMA_EDDS = "eddsdbo";

		private static readonly string _LOGGING_TABLE_NAME = "RelativityLogs";

		private static readonly string _ID = "ID";

		private LoggerOptions _options;

		public MSSqlServerSinkFactory(LoggerOptions options)
		{
			_options = options;
		}

		public ILogEventSink GetEddsLogSinkConfig(Configuration.Sink sink)
		{
			// With no connection string there is nothing to connect to, so a NullSink is returned
			// and the logger can still be built.
			if (string.IsNullOrEmpty(_options.ConnectionString))
			{
				return new NullSink();
			}
			return new MSSqlServerSink(_options.ConnectionString, _LOGGING_TABLE_NAME, 50, MSSqlServerSink.DefaultPeriod, null, autoCreateSqlTable: false, GetSharedColumnOptions(), _DEFAULT_SCHEMA_EDDS);
		}

		/// <summary>
		/// Unlike the EDDS path, this one ignores the logger options and reads everything from the
		/// sink configuration, which must be a SQLSinkConfig.
		/// </summary>
		public ILogEventSink GetSQLSinkConfig(Configuration.Sink sink)
		{
			SQLSinkConfig sQLSinkConfig = sink as SQLSinkConfig;
			return new MSSqlServerSink(sQLSinkConfig.ConnectionString, sQLSinkConfig.TableName, 50, MSSqlServerSink.DefaultPeriod, null, autoCreateSqlTable: false, GetSharedColumnOptions(), sQLSinkConfig.SchemaName);
		}

		/// <summary>
		/// Both sinks map the identity column to a column named ID, so existing tables must use
		/// that name.
		/// </summary>
		private ColumnOptions GetSharedColumnOptions()
		{
			ColumnOptions columnOptions = new ColumnOptions();
			columnOptions.Id.ColumnName = _ID;
			return columnOptions;
		}
	}
}
