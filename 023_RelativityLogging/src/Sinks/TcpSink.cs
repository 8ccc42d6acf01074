using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Serilog.Events;
using Serilog.Formatting;
using Serilog.Sinks.PeriodicBatching;

namespace Relativity.Logging.Sinks
{
	public class TcpSink : PeriodicBatchingSink
	{
		private readonly TcpSinkConnectionInfo _connectionInfo;
		/// <summary>
		/// Created on the first non-empty batch and kept for later ones; each batch connects it,
		/// writes, flushes and closes it.
		/// </summary>
		private TcpSinkConnection _client;

		private readonly ITextFormatter _textFormatter;
		private readonly IInternalLogger _internalLogger;

		public TcpSink(TcpSinkConnectionInfo connectionInfo, ITextFormatter textFormatter, int batchPostingLimit, TimeSpan period, IInternalLogger internalLogger)
			: base(batchPostingLimit, period)
		{
			if (textFormatter == null)
			{
				throw new ArgumentNullException(nameof(textFormatter));
			}

			_textFormatter = textFormatter;
			_connectionInfo = connectionInfo;
			_internalLogger = internalLogger;
		}

		protected static readonly UTF8Encoding Utf8 = new UTF8Encoding();

		protected override async Task EmitBatchAsync(IEnumerable<LogEvent> events)
		{
			// An empty batch returns at once, without creating or connecting the client.
			if (events.Any())
			{
				if (_client == null)
				{
					_client = new TcpSinkConnection(_connectionInfo);
				}
				try
				{
					await _client.ConnectAsync().ConfigureAwait(false);

					var enumerator = events.GetEnumerator();
					try
					{
						while (enumerator.MoveNext())
						{
							var logEvent = enumerator.Current;
							// Each event is formatted into its own string and sent as UTF-8 bytes,
							// written back to back; any separator between events must come from
							// the formatter.
							var stringWriter = new StringWriter();
							_textFormatter.Format(logEvent, stringWriter);
							var bytes = Utf8.GetBytes(stringWriter.ToString());
							await _client.WriteAsync(bytes, 0, bytes.Length).ConfigureAwait(false);
						}
					}
					finally
					{
						enumerator.Dispose();
					}

					// Runs only after every event is written, so a failed write skips the flush.
					await _client.FlushAsync().ConfigureAwait(false);
				}
				finally
				{
					// Closed even when the connection or a write fails, so no client is left open.
					_client.Close();
				}
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (_client != null)
			{
				// Blocks until the flush finishes; a failure surfaces from Wait wrapped in an
				// AggregateException and stops the rest of Dispose.
				_client.FlushAsync().Wait();
				_client.Close();
			}

			base.Dispose(disposing);
		}
	}

}
