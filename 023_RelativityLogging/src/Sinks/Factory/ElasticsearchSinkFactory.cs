/*
 * Builds a Serilog Elasticsearch sink from a data-grid sink configuration. Events are sent to the
 * configured endpoint, into one index per day, and are written with the extended JSON formatter.
 */
using Relativity.Logging.Configuration;
using Relativity.Logging.Configuration.Serilog;
using Relativity.Logging.Sinks;
using Serilog.Core;
using Serilog.Debugging;
using Serilog.Sinks.Elasticsearch;

namespace Relativity.Logging.Sinks.Factory
{
	public class ElasticsearchSinkFactory
	{
		/// <summary>
		/// The Elasticsearch sink fills the placeholder with each event's timestamp, so events go
		/// to one index per day.
		/// </summary>
		private static readonly string _INDEX_FORMAT = "rellogs-{0:yyyy.MM.dd}";

		public ILogEventSink GetElasticsearchSink(Configuration.Sink sink)
		{
			// The caller must pass a DataGridSinkConfig. Any other type makes the cast null, and
			// the next line then throws.
			DataGridSinkConfig dataGridSinkConfig = sink as DataGridSinkConfig;
			ElasticsearchSinkOptions elasticOptions = new ElasticsearchSinkOptions(dataGridSinkConfig.DataGridEndPoint);
			elasticOptions.IndexFormat = _INDEX_FORMAT;
			elasticOptions.CustomFormatter = new ElasticSearchJsonFormatterExtended(false, string.Empty, true, null, null, false);
			return new ElasticsearchSink(elasticOptions);
		}
	}
}
