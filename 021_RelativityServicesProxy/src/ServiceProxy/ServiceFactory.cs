using System;

namespace Relativity.Services.ServiceProxy
{
	/// <summary>
	/// Creates proxies for service interfaces.
	/// </summary>
	public class ServiceFactory
	{
		public ServiceFactory(ServiceFactorySettings settings)
		{
			this.Settings = settings ?? throw new ArgumentNullException(nameof(settings));
		}

		public ServiceFactorySettings Settings { get; }

		public T CreateProxy<T>()
			where T : IDisposable
		{
			throw new NotImplementedException();
		}
	}

	/// <summary>
	/// Where a service factory sends its calls, and with which credentials.
	/// </summary>
	public class ServiceFactorySettings
	{
		public ServiceFactorySettings(Uri relativityRestUri, Credentials credentials)
		{
			this.RelativityRestUri = relativityRestUri;
			this.Credentials = credentials;
		}

		public Credentials Credentials { get; }

		public Uri RelativityRestUri { get; }
	}
}
