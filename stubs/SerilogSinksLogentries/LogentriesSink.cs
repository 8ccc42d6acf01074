// Stand-in for the Logentries sink package (Serilog.Sinks.Logentries), which is not served: the
// hosted log service takes lines over TCP, each line led by the account's token. This sends each
// batch so, over SSL when asked, to the endpoint named by LOGENTRIES_ENDPOINT (host:port; by
// default this machine, port 443 with SSL and 80 without).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Security;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Serilog.Events;
using Serilog.Formatting;
using Serilog.Sinks.PeriodicBatching;

namespace Serilog.Sinks.Logentries
{
	public class LogentriesSink : PeriodicBatchingSink
	{
		private readonly ITextFormatter _textFormatter;
		private readonly string _token;
		private readonly bool _useSsl;

		public LogentriesSink(ITextFormatter textFormatter, string token, bool useSsl, int batchPostingLimit, TimeSpan period)
			: base(batchPostingLimit, period)
		{
			_textFormatter = textFormatter ?? throw new ArgumentNullException(nameof(textFormatter));
			_token = token;
			_useSsl = useSsl;
		}

		protected override async Task EmitBatchAsync(IEnumerable<LogEvent> events)
		{
			var text = new StringBuilder();
			foreach (LogEvent logEvent in events)
			{
				var line = new StringWriter();
				_textFormatter.Format(logEvent, line);
				// One event per line: line breaks inside the text would start a new entry.
				text.Append(_token).Append(' ').Append(line.ToString().Replace("\r", " ").Replace("\n", " ").TrimEnd()).Append('\n');
			}

			string[] endpoint = (Environment.GetEnvironmentVariable("LOGENTRIES_ENDPOINT") ?? "localhost:" + (_useSsl ? 443 : 80)).Split(':');
			using (var client = new TcpClient())
			{
				await client.ConnectAsync(endpoint[0], int.Parse(endpoint[1])).ConfigureAwait(false);
				Stream stream = client.GetStream();
				if (_useSsl)
				{
					var ssl = new SslStream(stream);
					await ssl.AuthenticateAsClientAsync(endpoint[0]).ConfigureAwait(false);
					stream = ssl;
				}

				byte[] bytes = Encoding.UTF8.GetBytes(text.ToString());
				await stream.WriteAsync(bytes, 0, bytes.Length).ConfigureAwait(false);
				await stream.FlushAsync().ConfigureAwait(false);
			}
		}
	}
}
