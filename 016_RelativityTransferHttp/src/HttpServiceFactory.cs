/*
 * Extends the shared service factory with the choice of file I/O back end used for HTTP transfers.
 */
namespace Relativity.Transfer.Http
{
	using Relativity.Transfer.Http.Kepler;
	using Relativity.Kepler.Exceptions;
	using Relativity.Transfer.Http.Resources;
	using Relativity.Transfer.Http.WebApi;

	internal class HttpServiceFactory : ServiceFactory, IRelativityHttpServiceFactory
	{
		public HttpServiceFactory(
				RelativityConnectionInfo connectionInfo,
				HttpClientConfiguration configuration,
				ITransferLog log)
				: base(connectionInfo, configuration, log)
		{
		}

		public IFileIoService CreateFileIoService(Workspace workspace)
		{
			var userService = this.CreateUserManagerService();
			// The legacy toggle picks the Web API service, which needs the workspace and a user
			// manager service; otherwise the Kepler service is used and both go unused.
			if (this.UseLegacyWebApiToggle.Value)
			{
				var httpConfiguration = this.Configuration as HttpClientConfiguration;
				return new FileIoWebApiService(this.ConnectionInfo, workspace, httpConfiguration, userService, this.TransferLog);
			}
			else
			{
				return new FileIoKeplerService(this.ConnectionInfo, this.Configuration, this.TransferLog);
			}
		}
	}
}
