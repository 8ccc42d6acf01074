using System;
using System.Net.Http;
using Relativity.DataTransfer.Legacy.SDK.ImportExport.V1;
using Relativity.Services.ServiceProxy;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer.Kepler
{
	// The proxy's factory, not the transfer core's ServiceFactory of the enclosing namespace.
	using ServiceFactory = Relativity.Services.ServiceProxy.ServiceFactory;

	/// <summary>
	/// Represents base class for Relativity Core APIs integration.
	/// </summary>
	internal abstract class KeplerServiceBase
	{
		/// <summary>
		/// Represents the Relativity REST API endpoint address.
		/// </summary>
		private const string _REST_API_PATH = "/relativity.rest/api/";

		/// <summary>
		/// Represents service factory used to create service proxies.
		/// </summary>
		private ServiceFactory serviceFactory;

		/// <summary>
		/// Represents the safety lock.
		/// </summary>
		private readonly object @lock = new object();

		/// <summary>
		/// Initializes a new instance of the <see cref="KeplerServiceBase"/> class.
		/// </summary>
		/// <param name="connectionInfo">
		/// The connection info.
		/// </param>
		/// <param name="configuration">
		/// Configuration settings.
		/// </param>
		/// <param name="log">
		/// The transfer log.
		/// </param>
		protected KeplerServiceBase(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
		{
			// Configuration is checked first because its flag decides whether this Kepler-based
			// service may be built at all.
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			// This base class serves only the Kepler communication mode, so a configuration asking
			// for the legacy Web API is rejected here.
			if (configuration.UseLegacyWebApi)
			{
				throw new ArgumentException(CoreStrings.InvalidCommunicationModeExceptionMessage, nameof(configuration.UseLegacyWebApi));
			}

			this.Log = log ?? throw new ArgumentNullException(nameof(log));
			this.ConnectionInfo = connectionInfo ?? throw new ArgumentNullException(nameof(connectionInfo));
			// Copied once at construction; later changes to the configuration do not reach this
			// instance, though the property can still be set directly.
			this.MaxRetryAttempts = configuration.MaxHttpRetryAttempts;
		}

		/// <summary>
		/// Gets the Relativity connection info.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets the maximum number of retry attempts.
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets the log.
		/// </summary>
		protected ITransferLog Log { get; }

		/// <summary>
		/// Creates Kepler service proxy.
		/// </summary>
		/// <typeparam name="T">
		/// Type of kepler service.
		/// </typeparam>
		/// <returns>
		/// The service proxy.
		/// </returns>
		protected T CreateProxy<T>()
			where T : IDisposable
		{
			// Double-checked lazy creation: the factory is built at most once under the lock,
			// while later calls skip the lock.
			if (this.serviceFactory == null)
			{
				lock (this.@lock)
				{
					if (this.serviceFactory == null)
					{
						Credentials credentials = this.ConnectionInfo.Credential.CreateRelativityCredentials();
						// The REST path is resolved against the host, so the host's own path
						// segment is replaced unless it ends with a slash.
						ServiceFactorySettings settings = new ServiceFactorySettings(new Uri(this.ConnectionInfo.Host, KeplerServiceBase._REST_API_PATH), credentials);
						this.serviceFactory = new ServiceFactory(settings);
					}
				}
			}

			return this.serviceFactory.CreateProxy<T>();
		}
	}
}
