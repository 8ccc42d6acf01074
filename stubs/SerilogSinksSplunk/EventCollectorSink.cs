// Stand-in for the Splunk sink package (Serilog.Sinks.Splunk), which is not served: posts each
// batch of formatted events to the HTTP event collector at host + "/" + uriPath, authorised by
// the collector (HEC) token.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
using Serilog.Events;
using Serilog.Formatting;
using Serilog.Sinks.PeriodicBatching;

namespace Serilog.Sinks.Splunk
{
	public class EventCollectorSink : PeriodicBatchingSink
	{
		private readonly HttpClient _client;
		private readonly string _uri;
		private readonly ITextFormatter _jsonFormatter;

		public EventCollectorSink(string splunkHost, string eventCollectorToken, string uriPath, int batchIntervalInSeconds, int batchSizeLimit, ITextFormatter jsonFormatter, HttpMessageHandler messageHandler)
			: base(batchSizeLimit, TimeSpan.FromSeconds(batchIntervalInSeconds))
		{
			_uri = splunkHost + "/" + uriPath;
			_jsonFormatter = jsonFormatter;
			_client = messageHandler == null ? new HttpClient() : new HttpClient(messageHandler);
			_client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Splunk", eventCollectorToken);
		}

		protected override async Task EmitBatchAsync(IEnumerable<LogEvent> events)
		{
			var body = new StringWriter();
			foreach (LogEvent logEvent in events)
			{
				_jsonFormatter.Format(logEvent, body);
			}

			using (HttpResponseMessage response = await _client.PostAsync(_uri, new StringContent(body.ToString(), Encoding.UTF8, "application/json")).ConfigureAwait(false))
			{
				response.EnsureSuccessStatusCode();
			}
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
			_client.Dispose();
		}
	}
}
