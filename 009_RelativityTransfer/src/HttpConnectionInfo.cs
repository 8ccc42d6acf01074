namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// The host and credential an HTTP client of the server connects with.
	/// </summary>
	public sealed class HttpConnectionInfo
	{
		public HttpConnectionInfo(RelativityConnectionInfo connectionInfo)
			: this(connectionInfo?.Host, connectionInfo?.Credential)
		{
		}

		public HttpConnectionInfo(Uri host, IHttpCredential credential)
		{
			this.Host = host ?? throw new ArgumentNullException(nameof(host));
			this.Credential = credential;
		}

		public IHttpCredential Credential { get; }

		public Uri Host { get; }
	}
}
