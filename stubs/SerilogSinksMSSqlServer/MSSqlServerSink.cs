// Stand-in for the SQL Server sink package (Serilog.Sinks.MSSqlServer): no served version fits
// (3.0.46 is built on Serilog 1 without the schema argument, 5.5.0 does not restore, 10.0.1 needs
// Serilog 4 and is no ILogEventSink). Inserts each batch into [schema].[table] with parameters: the
// identity column is left to the server; Message, MessageTemplate, Level, TimeStamp, Exception
// and Properties (as JSON) are written. The table must exist (part 023 never asks to create it).
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Threading.Tasks;
using Serilog.Events;
using Serilog.Formatting.Json;
using Serilog.Sinks.PeriodicBatching;

namespace Serilog.Sinks.MSSqlServer
{
	public class MSSqlServerSink : PeriodicBatchingSink
	{
		public static readonly TimeSpan DefaultPeriod = TimeSpan.FromSeconds(5);

		private readonly string _connectionString;
		private readonly string _insert;
		private readonly IFormatProvider _formatProvider;

		public MSSqlServerSink(string connectionString, string tableName, int batchPostingLimit, TimeSpan period, IFormatProvider formatProvider, bool autoCreateSqlTable, ColumnOptions columnOptions, string schemaName)
			: base(batchPostingLimit, period)
		{
			if (autoCreateSqlTable)
			{
				throw new NotSupportedException("This stand-in writes to an existing table only.");
			}

			_connectionString = connectionString;
			_formatProvider = formatProvider;
			_insert = $"INSERT INTO [{schemaName ?? "dbo"}].[{tableName}] ([Message], [MessageTemplate], [Level], [TimeStamp], [Exception], [Properties]) " +
				"VALUES (@Message, @MessageTemplate, @Level, @TimeStamp, @Exception, @Properties)";
		}

		protected override async Task EmitBatchAsync(IEnumerable<LogEvent> events)
		{
			using (var connection = new SqlConnection(_connectionString))
			{
				await connection.OpenAsync().ConfigureAwait(false);
				foreach (LogEvent logEvent in events)
				{
					var properties = new StringWriter();
					var valueFormatter = new JsonValueFormatter();
					properties.Write('{');
					string separator = string.Empty;
					foreach (KeyValuePair<string, LogEventPropertyValue> property in logEvent.Properties)
					{
						properties.Write(separator);
						JsonValueFormatter.WriteQuotedJsonString(property.Key, properties);
						properties.Write(':');
						valueFormatter.Format(property.Value, properties);
						separator = ",";
					}

					properties.Write('}');
					using (var command = new SqlCommand(_insert, connection))
					{
						command.Parameters.Add("@Message", SqlDbType.NVarChar).Value = logEvent.RenderMessage(_formatProvider);
						command.Parameters.Add("@MessageTemplate", SqlDbType.NVarChar).Value = logEvent.MessageTemplate.Text;
						command.Parameters.Add("@Level", SqlDbType.NVarChar).Value = logEvent.Level.ToString();
						command.Parameters.Add("@TimeStamp", SqlDbType.DateTimeOffset).Value = logEvent.Timestamp;
						command.Parameters.Add("@Exception", SqlDbType.NVarChar).Value = (object)logEvent.Exception?.ToString() ?? DBNull.Value;
						command.Parameters.Add("@Properties", SqlDbType.NVarChar).Value = properties.ToString();
						await command.ExecuteNonQueryAsync().ConfigureAwait(false);
					}
				}
			}
		}
	}
}
