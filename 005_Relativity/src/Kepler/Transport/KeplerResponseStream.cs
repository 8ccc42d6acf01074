/*
 * Wraps an HttpResponseMessage, or bare HttpContent, as an IKeplerStream. Construction copies the
 * content type, disposition, cache control, status code and a flattened header collection into
 * settable properties. The body itself is read only when GetStreamAsync is called. Dispose
 * releases the content and then the message, raises Disposed once, and clears its subscribers.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Collections.Specialized;
using System.Threading.Tasks;

namespace Relativity.Kepler.Transport
{
	public class KeplerResponseStream : IKeplerStream
	{
		private HttpResponseMessage _message;
		private HttpContent _content;
		private bool _disposed = false;
		public event EventHandler Disposed;

		/// <summary>
		/// Chains to the content constructor first, so ContentType and ContentDisposition are
		/// already set. A null message leaves every property null except Headers, which is an empty
		/// collection.
		/// </summary>
		public KeplerResponseStream(HttpResponseMessage message) : this(message?.Content)
		{
			_message = message;
			this.CacheControl = message?.Headers?.CacheControl?.ToString();
			this.StatusCode = message?.StatusCode;
			this.Headers = GetHeaderCollection(message?.Headers, message?.Content?.Headers);

		}

		/// <summary>
		/// Keeps only the first value of each header; a header with values "a" and "b" yields "a".
		/// Response headers are added before content headers, and Add appends instead of replacing
		/// when a key repeats.
		/// </summary>
		private static NameValueCollection GetHeaderCollection(HttpResponseHeaders messageHeaders, HttpContentHeaders contentHeaders)
		{
			NameValueCollection results = new NameValueCollection();
			if (messageHeaders != null)
			{
				foreach (var header in messageHeaders)
				{
					results.Add(header.Key, header.Value?.FirstOrDefault());
				}
			}
			if (contentHeaders != null)
			{
				foreach (var header in contentHeaders)
				{
					results.Add(header.Key, header.Value?.FirstOrDefault());
				}
			}
			return results;
		}

		public KeplerResponseStream(HttpContent content)
		{
			_content = content;
			this.ContentType = content?.Headers?.ContentType?.ToString();
			this.ContentDisposition = content?.Headers?.ContentDisposition?.ToString();
		}

		/// <summary>
		/// The body can be read only while _content is set. Dispose sets it to null, so this must
		/// be called before disposal.
		/// </summary>
		public Task<Stream> GetStreamAsync()
		{
			return _content.ReadAsStreamAsync();
		}

		public string ContentType { get; set; }
		public string ContentDisposition { get; set; }
		public string CacheControl { get; set; }
		public HttpStatusCode? StatusCode { get; set; }
		public NameValueCollection Headers { get; set; }

		protected virtual void Dispose(bool disposing)
		{
			// A second call, or a call with disposing false, returns without disposing anything or
			// raising Disposed.
			if (!disposing || _disposed) return;

			_disposed = true;

			if (disposing)
			{
				if (_content != null)
				{
					_content.Dispose();
					_content = null;
				}
				if (_message != null)
				{
					_message.Dispose();
					_message = null;
				}
			}

			// The finally block clears subscribers even if a handler throws, so the event cannot
			// fire twice. Handlers receive null event args.
			try
			{
				Disposed?.Invoke(this, null);
			}
			finally
			{
				Disposed = null;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

}
