/*
 * Holds the target address and port of a TCP sink, plus a queue size limit with a default of
 * 10000.
 */
using System.Net;

namespace Relativity.Logging.Sinks
{
	public class TcpSinkConnectionInfo
	{
		public const int DefaultMaxQueueSize = 10000;

		public IPAddress Host { get; }

		public int Port { get; }

		public int MaxQueueSize { get; set; } = 10000;


		/// <summary>
		/// IPAddress.Parse accepts only a literal IP address. A host name throws FormatException.
		/// </summary>
		public TcpSinkConnectionInfo(string host, int port)
			: this(IPAddress.Parse(host), port)
		{
		}

		public TcpSinkConnectionInfo(IPAddress host, int port)
		{
			Host = host;
			Port = port;
		}
	}
}
