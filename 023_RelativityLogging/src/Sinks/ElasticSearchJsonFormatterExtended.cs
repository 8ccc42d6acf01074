using System;
using Serilog.Formatting.Elasticsearch;

namespace Relativity.Logging.Sinks
{
	/// <summary>
	/// The JSON formatter of the data grid (search cluster) sink.
	/// </summary>
	public class ElasticSearchJsonFormatterExtended : ElasticsearchJsonFormatter
	{
		public ElasticSearchJsonFormatterExtended(bool omitEnclosingObject, string closingDelimiter, bool renderMessage, IFormatProvider formatProvider, ISerializer serializer, bool inlineFields)
			: base(omitEnclosingObject, closingDelimiter, renderMessage, formatProvider, serializer, inlineFields)
		{
		}
	}
}
