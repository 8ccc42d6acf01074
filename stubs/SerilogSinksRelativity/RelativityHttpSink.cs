// Stand-in for the product maker's HTTP sink (Serilog.Sinks.Relativity), which is not to be had:
// posts each batch as a JSON array to the instance URL with the given credential, every event
// stamped with the logger's system.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using Serilog.Events;
using Serilog.Formatting.Json;
using Serilog.Sinks.PeriodicBatching;

namespace Serilog.Sinks.Relativity
{
	public class RelativityHttpSink : PeriodicBatchingSink
	{
		private readonly HttpClient _client;
		private readonly Uri _instanceUrl;
		private readonly string _system;
		private readonly JsonFormatter _formatter = new JsonFormatter(renderMessage: true);

		public RelativityHttpSink(Uri instanceUrl, NetworkCredential credential, string system, int batchSizeLimit, TimeSpan period)
			: base(batchSizeLimit, period)
		{
			_instanceUrl = instanceUrl ?? throw new ArgumentNullException(nameof(instanceUrl));
			_system = system;
			_client = new HttpClient(new HttpClientHandler { Credentials = credential, PreAuthenticate = true });
		}

		protected override async Task EmitBatchAsync(IEnumerable<LogEvent> events)
		{
			var body = new StringWriter();
			body.Write('[');
			string separator = string.Empty;
			foreach (LogEvent logEvent in events)
			{
				logEvent.AddPropertyIfAbsent(new LogEventProperty("System", new ScalarValue(_system)));
				body.Write(separator);
				var one = new StringWriter();
				_formatter.Format(logEvent, one);
				body.Write(one.ToString().TrimEnd());
				separator = ",";
			}

			body.Write(']');
			using (HttpResponseMessage response = await _client.PostAsync(_instanceUrl, new StringContent(body.ToString(), Encoding.UTF8, "application/json")).ConfigureAwait(false))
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
