/*
 * IKeplerStream whose body comes from a delegate that writes into a target stream. GetStreamAsync
 * runs that delegate into a new MemoryStream and returns the stream rewound, so the whole body is
 * held in memory. Dispose releases the buffer held at that time.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Threading.Tasks;

namespace Relativity.Kepler.Transport
{
	public class KeplerStream : IKeplerStream
	{
		private bool _disposed = false;
		private Stream _stream;

		public Func<Stream, Task> SendStream { get; private set; }

		public KeplerStream(Func<Stream, Task> sendStream)
		{
			SendStream = sendStream;
		}

		/// <summary>
		/// Wraps a ready stream. The delegate copies it into the target and then disposes it, so
		/// this source can be sent only once.
		/// </summary>
		public KeplerStream(Stream sendStream)
		{
			SendStream = async (stream) =>
			{
				using (sendStream)
				{
					await sendStream.CopyToAsync(stream).ConfigureAwait(false);
				}
			};
		}
    
    /// <summary>
    /// Each call creates a new buffer and runs the delegate again. The caller reads the returned
    /// stream, but this object still owns and disposes it.
    /// </summary>
    public async Task<Stream> GetStreamAsync()
		{
			_stream = new MemoryStream();
			// Position is reset to the start once the delegate has written the data.
			await this.SendStream(_stream).ConfigureAwait(false);
			_stream.Position = 0;
			return _stream;
		}

		#region Interface
		public string ContentType { get; set; }
		public string ContentDisposition { get; set; }
		public string CacheControl { get; set; }
		public HttpStatusCode? StatusCode { get; set; }
		public NameValueCollection Headers { get; set; }
		#endregion

		/// <summary>
		/// Runs at most once; a later call, or one with disposing false, does nothing.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposing || _disposed)
			{
				return;
			}

			_disposed = true;
			_stream?.Dispose();
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
