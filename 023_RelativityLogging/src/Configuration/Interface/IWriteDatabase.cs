/*
 * Each method takes the sink's name and the settings one kind of sink needs; the six methods match
 * the SinkType kinds other than EDDSLogging.
 */
namespace Relativity.Logging.Configuration.Interface
{
	/// <summary>
	/// Writes the sinks of the logging database.
	/// </summary>
	public interface IWriteDatabase
	{
		void EnsureFileSink(string name, string logFileLocation, int maxFileSize);

		void EnsureDataGridSink(string name, string dataGridEndPoint);

		void EnsureSqlSinkSource(string name, string connectionString, string tableName);

		void EnsureLogentriesSinkSource(string name, string token);

		void EnsureTcpSinkSource(string name, string host, int port);

		void EnsureSplunkSinkSource(string name, string collectorUrl, string hecToken);
	}
}
