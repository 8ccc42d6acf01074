/*
 * Wraps a TcpClient to send raw bytes to the host and port in a TcpSinkConnectionInfo.
 * ConnectAsync must finish before WriteAsync, because the stream is null until then. FlushAsync
 * does nothing before a connection exists, and Close logs closing errors instead of throwing them.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Threading.Tasks;
using Relativity.Logging.Tools;

namespace Relativity.Logging.Sinks
{
	public class TcpSinkConnection
	{
		private readonly TcpSinkConnectionInfo _connectionInfo;

		private TcpClient _tcpClient;

		private Stream _memStream;

		public TcpSinkConnection(TcpSinkConnectionInfo connectionInfo)
		{
			_connectionInfo = connectionInfo;
		}

		public async Task ConnectAsync()
		{
			// NoDelay turns off Nagle batching, so small log writes are sent at once instead of
			// being held back.
			_tcpClient = new TcpClient
			{
				NoDelay = true
			};
			await _tcpClient.ConnectAsync(_connectionInfo.Host, _connectionInfo.Port).ConfigureAwait(continueOnCapturedContext: false);
			_memStream = _tcpClient.GetStream();
		}

		public async Task WriteAsync(byte[] buffer, int offset, int count)
		{
			await _memStream.WriteAsync(buffer, offset, count).ConfigureAwait(continueOnCapturedContext: false);
		}

		public async Task FlushAsync()
		{
			if (_memStream != null)
			{
				await _memStream.FlushAsync().ConfigureAwait(continueOnCapturedContext: false);
			}
		}

		/// <summary>
		/// The stream field is not cleared, so the connection is not meant to be reused after
		/// Close.
		/// </summary>
		public void Close()
		{
			if (_tcpClient != null)
			{
				try
				{
					_tcpClient.Close();
				}
				catch (Exception ex)
				{
					InternalLogger.Write("Exception while closing client: " + ex.Message);
				}
			}
		}
	}
}
