/*
 * Builds Web API services; the user manager service feeds the Relativity manager factory.
 */
namespace Relativity.Transfer
{
	internal interface IWebApiServiceFactory
	{
		IUserManagerService CreateUserManagerWebApiService(ClientConfiguration configuration);

		/// <summary>
		/// Pass the service returned by CreateUserManagerWebApiService here.
		/// </summary>
		IRelativityManagerService CreateRelativityManagerWebApiService(IUserManagerService service, ClientConfiguration configuration);
	}
}
