namespace Relativity.Transfer
{
	/// <summary>
	/// The whole factory of the server's services: the REST and legacy web API services and the
	/// instance settings configuration service, as <see cref="ServiceFactory"/> makes them.
	/// </summary>
	internal interface IServiceFactory : IRelativityServiceFactory, IWebApiServiceFactory, IInstanceSettingsConfigurationServiceFactory
	{
	}
}
