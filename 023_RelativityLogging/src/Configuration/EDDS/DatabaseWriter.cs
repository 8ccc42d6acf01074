/*
 * Saves logging settings to the logging database: rules, configurations, sinks and sink types are
 * each written by one stored procedure or plain statement, using parameters built here. Every
 * database call builds a new gateway context from the connection string in the options and passes
 * 30 as the final argument. Sink methods first call EnsureSinkType. It reads the SinkType table,
 * inserts a row when the name is missing, and reads the table again to return the stored row.
 * Typed sinks pass their settings as separate parameters. Other sinks serialize one of
 * SinkJSONFactory's nested data classes to JSON and store it with the sink type ID.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Linq;
using Relativity.Logging.Configuration;
using Relativity.Logging.Configuration.Interface;

namespace Relativity.Logging.Configuration.EDDS
{
    public class DatabaseWriter : IWriteDatabase, IWriteConfigurationsParts
    {
        /// <summary>
        /// One row of the SinkType table as mapped by GetSinkTypeDataFromRow, used only inside this
        /// class to find or add sink types by name.
        /// </summary>
        private class SinkTypeData
        {
            public int ID;
            public string Name;
        }

        private static readonly string _SP_ENSURE_RULE = "Execute [eddsdbo].[EnsureRule] @RuleID, @Order, @MachineName, @System, @SubSystem, @Application, @LoggingLevel, @SemicolonDelimitedListOfSinkNames";
        private static readonly string _SP_DELETE_RULE = "Execute [eddsdbo].[DeleteRule] @RuleID";

        private static readonly string _SP_ENSURE_CONFIG = "Execute [eddsdbo].[EnsureConfiguration] @ConfigurationID, @Order, @MachineName, @System, @SubSystem, @Application, @LoggingEnabled";
        private static readonly string _DELETE_CONFIG = "DELETE FROM [eddsdbo].[Configuration] WHERE ID = @ConfigurationID";

        /// <summary>
        /// These two statements name the EDDSLogging database explicitly, while the others run
        /// against whatever database the connection string selects.
        /// </summary>
        private static readonly string _SELECT_SINK_TYPE = "Select [ID], [Name] from [EDDSLogging].[eddsdbo].[SinkType]";
        private static readonly string _INSERT_NEW_SINK_TYPE = "Insert INTO [EDDSLogging].[eddsdbo].[SinkType] (ID, Name) Values (@ID, @Name)";

        private static readonly string _SP_ENSURE_SINK_FILE_SYSTEM = "Execute [eddsdbo].[EnsureSink_File] @Name, @LogFileLocation, @MaxFileSizeInMB";
        private static readonly string _SP_ENSURE_SINK_DATAGRID = "Execute [eddsdbo].[EnsureSink_DataGrid] @Name, @DataGridEndPoint";
        private static readonly string _SP_ENSURE_SINK_SQL_SERVER = "Execute [eddsdbo].[EnsureSink_SQLServer] @Name, @ConnectionString, @TableName";
        private static readonly string _SP_ENSURE_SINK_GENERIC = "Execute [eddsdbo].[EnsureSink] @Name, @SinkTypeID, @Data";
        /// <summary>
        /// Source of the connection string, read on every call rather than kept in a field, so each
        /// method builds its own context.
        /// </summary>
        private readonly LoggerOptions _options;

        public DatabaseWriter(LoggerOptions options)
        {
            this._options = options;
        }


        /// <summary>
        /// Creates or updates one rule through the procedure; the parameter names come from
        /// ConfigConstants and must match the @ placeholders in _SP_ENSURE_RULE.
        /// </summary>
        public void EnsureRule(Rule rule)
        {
            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = GetRuleOptionsParameters(rule);
            context.ExecuteNonQuerySQLStatement(_SP_ENSURE_RULE, parameters, 30);
        }

        public void DeleteRule(Rule rule)
        {
            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = GetRuleOptionsParameters(rule);

            context.ExecuteNonQuerySQLStatement(_SP_DELETE_RULE, parameters, 30);
        }

        /// <summary>
        /// Builds the eight rule parameters. Null text fields become empty strings, so the
        /// procedure never receives null for machine, system, subsystem or application. Id, Order
        /// and LoggingLevel go as Int, and the rule's sinks go as one semicolon-delimited string
        /// produced by the rule itself.
        /// </summary>
        private List<SqlParameter> GetRuleOptionsParameters(Rule rule)
        {
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.RULE_ID_CAPS, SqlDbType.Int) {Value = rule.Id};
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.MACHINE_NAME_CAPS, SqlDbType.NVarChar) { Value = (rule.MachineName ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.SYSTEM_CAPS, SqlDbType.NVarChar) { Value = (rule.System ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.SUB_SYSTEM_CAPS, SqlDbType.NVarChar) { Value = (rule.SubSystem ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.APPLICATION_CAPS, SqlDbType.NVarChar) { Value = (rule.Application ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.ORDER_CAPS, SqlDbType.Int) { Value = rule.Order };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.LOGGING_LEVEL_CAPS, SqlDbType.Int) { Value = rule.LoggingLevel };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.SEMICOLON_DELIM_LIST_OF_SINK_NAMES_CAPS, SqlDbType.NVarChar) { Value = rule.GetSemicolonDelimitedSinks() };
            parameters.Add(param);

            return parameters;
        }


        /// <summary>
        /// Creates or updates one configuration the same way EnsureRule handles a rule, using the
        /// configuration procedure and parameter list.
        /// </summary>
        public void EnsureConfiguration(Configuration config)
        {
            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = GetConfigOptionsParameters(config);
            context.ExecuteNonQuerySQLStatement(_SP_ENSURE_CONFIG, parameters, 30);
        }

        public void DeleteConfiguration(Configuration config)
        {
            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = GetConfigOptionsParameters(config);
            context.ExecuteNonQuerySQLStatement(_DELETE_CONFIG, parameters, 30);
        }

        /// <summary>
        /// Builds seven configuration parameters, mirroring the rule list but with the
        /// configuration ID and LoggingEnabled in place of the rule ID, logging level and sink
        /// list; null text fields again become empty strings.
        /// </summary>
        private List<SqlParameter> GetConfigOptionsParameters(Configuration config)
        {
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.CONFIGURATION_ID_CAPS, SqlDbType.Int) { Value = config.Id };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.MACHINE_NAME_CAPS, SqlDbType.NVarChar) { Value = (config.MachineName ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.SYSTEM_CAPS, SqlDbType.NVarChar) { Value = (config.System ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.SUB_SYSTEM_CAPS, SqlDbType.NVarChar) { Value = (config.SubSystem ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.APPLICATION_CAPS, SqlDbType.NVarChar) { Value = (config.Application ?? "") };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.ORDER_CAPS, SqlDbType.Int) { Value = config.Order };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.LOGGING_ENABLED_CAPS, SqlDbType.Int) { Value = config.LoggingEnabled };
            parameters.Add(param);

            return parameters;
        }

        /// <summary>
        /// Adds the FileSystem sink type row if needed before saving the sink; the returned row is
        /// not used because the file procedure takes no type ID, only name, location and maximum
        /// size.
        /// </summary>
        public void EnsureFileSink(string name, string logFileLocation, int maxFileSize)
        {
            EnsureSinkType("FileSystem");

            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.NAME_CAPS, SqlDbType.NVarChar) { Value = name };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.LOG_FILE_LOCATION_CAPS, SqlDbType.NVarChar) { Value = logFileLocation };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.MAX_FILE_SIZE_MB_CAPS, SqlDbType.Int) { Value = maxFileSize };
            parameters.Add(param);

            context.ExecuteNonQuerySQLStatement(_SP_ENSURE_SINK_FILE_SYSTEM, parameters, 30);
        }

        /// <summary>
        /// Same pattern as EnsureFileSink for the DataGrid type: ensure the type row exists, then
        /// call the DataGrid procedure with the name and endpoint.
        /// </summary>
        public void EnsureDataGridSink(string name, string dataGridEndPoint)
        {
            EnsureSinkType("DataGrid");

            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.NAME_CAPS, SqlDbType.NVarChar) { Value = name };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.DATAGRID_ENDPOINT_CAPS, SqlDbType.NVarChar) { Value = dataGridEndPoint };
            parameters.Add(param);
            context.ExecuteNonQuerySQLStatement(_SP_ENSURE_SINK_DATAGRID, parameters, 30);
        }


        /// <summary>
        /// Same pattern for the SQLServer type, sending the sink name, the target connection string
        /// and the table name to the SQL Server procedure.
        /// </summary>
        public void EnsureSqlSinkSource(string name, string connectionString, string tableName)
        {
            EnsureSinkType("SQLServer");

            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.NAME_CAPS, SqlDbType.NVarChar) { Value = name };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.CONNECTION_STRING_CAPS, SqlDbType.NVarChar) { Value = connectionString };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.TABLE_NAME_CAPS, SqlDbType.NVarChar) { Value = tableName };
            parameters.Add(param);

            context.ExecuteNonQuerySQLStatement(_SP_ENSURE_SINK_SQL_SERVER, parameters, 30);
        }


        /// <summary>
        /// Sink types without their own procedure go through EnsureSink, which stores their
        /// settings as JSON in the shape of SinkJSONFactory's nested classes; GetSinkFromData reads
        /// that JSON back into the same classes, so renaming a field changes the stored keys on
        /// both sides.
        /// </summary>
        public void EnsureLogentriesSinkSource(string name, string token)
        {
            var d = new SinkJSONFactory.LogentriesData {LogentriesToken = token};
            EnsureSink("Logentries", name, d);
        }

        public void EnsureTcpSinkSource(string name, string host, int port)
        {
            var d = new SinkJSONFactory.TcpData {Host = host, Port = port};
            EnsureSink("Tcp", name, d);
        }

        public void EnsureSplunkSinkSource(string name, string collectorUrl, string hecToken)
        {
            var d = new SinkJSONFactory.SplunkData {CollectorUrl = collectorUrl, HecToken = hecToken};
            EnsureSink("Splunk", name, d);
        }

        /// <summary>
        /// Ensures the type row, then sends the sink name, the ID found for the type name and the
        /// serialized settings to the generic procedure. For example, EnsureTcpSinkSource("t", "h",
        /// 5000) stores {"Host":"h","Port":5000} with the Tcp type ID.
        /// </summary>
        private void EnsureSink(string sinkTypeName, string sinkName, object data)
        {
            var sinkTypeData = EnsureSinkType(sinkTypeName);

            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.NAME_CAPS, SqlDbType.NVarChar) { Value = sinkName };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.SINK_TYPE_ID_CAPS, SqlDbType.Int) { Value = sinkTypeData.ID };
            parameters.Add(param);

            string json = Newtonsoft.Json.JsonConvert.SerializeObject(data);
            param = new SqlParameter(ConfigConstants.DATA_CAPS, SqlDbType.NVarChar) { Value = json };
            parameters.Add(param);

            context.ExecuteNonQuerySQLStatement(_SP_ENSURE_SINK_GENERIC, parameters, 30);
        }


        /// <summary>
        /// Returns the SinkType row whose name equals the given one, comparing ordinally and
        /// case-sensitively, inserting it first when absent. A new ID is the ID of the last row
        /// read plus one, or 0 when the table is empty: rows with IDs 0, 1 and 2 give 3.
        /// </summary>
        private SinkTypeData EnsureSinkType(string sinkTypeNameProvided)
        {
            var sinkTypesFound = ReadAllSinksTypes();

            bool sinkTypeFound = sinkTypesFound.Any(s => s.Name.Equals(sinkTypeNameProvided));
            if (!sinkTypeFound)
            {
                int nextID = 0;
                if (sinkTypesFound.Count > 0)
                {
                    nextID = sinkTypesFound.Last().ID + 1;
                }

                var sinkTypeData = new SinkTypeData
                {
                    ID = nextID,
                    Name = sinkTypeNameProvided
                };
                InsertNewSinkType(sinkTypeData);
            }

            // Reading again after the insert returns the row as stored; Single throws if no row,
            // or more than one row, carries the name.
            sinkTypesFound = ReadAllSinksTypes();
            return sinkTypesFound.Single(x => x.Name.Equals(sinkTypeNameProvided));
        }
        /// <summary>
        /// Reads every SinkType row, mapping each through GetSinkTypeDataFromRow.
        /// </summary>
        private List<SinkTypeData> ReadAllSinksTypes()
        {
            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var result = context.ExecuteSqlStatementAsList<SinkTypeData>(_SELECT_SINK_TYPE, GetSinkTypeDataFromRow, 30);
            return result;
        }
        private void InsertNewSinkType(SinkTypeData sinkTypeData)
        {
            var context = new global::kCura.Data.RowDataGateway.Context(_options.ConnectionString);
            var parameters = GetSinkTypeOptionsParameters(sinkTypeData);
            context.ExecuteNonQuerySQLStatement(_INSERT_NEW_SINK_TYPE, parameters, 30);
        }

        private List<SqlParameter> GetSinkTypeOptionsParameters(SinkTypeData sinkTypeData)
        {
            var parameters = new List<SqlParameter>();

            var param = new SqlParameter(ConfigConstants.ID_CAPS, SqlDbType.Int) { Value = sinkTypeData.ID };
            parameters.Add(param);

            param = new SqlParameter(ConfigConstants.NAME, SqlDbType.NVarChar) { Value = sinkTypeData.Name };
            parameters.Add(param);

            return parameters;
        }
        /// <summary>
        /// Maps one reader row: the ID column is cast straight to int, and a DBNull name becomes an
        /// empty string.
        /// </summary>
        private SinkTypeData GetSinkTypeDataFromRow(IDataReader reader)
        {
            var result = new SinkTypeData();


            result.ID = ((int)reader[ConfigConstants.ID_CAPS]);
            result.Name = Convert.IsDBNull(reader[ConfigConstants.NAME_CAPS]) ? "" : ((string)reader[ConfigConstants.NAME]);

            return result;
        }
    }
}
