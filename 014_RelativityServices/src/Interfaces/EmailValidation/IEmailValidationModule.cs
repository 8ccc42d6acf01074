using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.EmailValidation
{
	/// <summary>
	/// The e-mail validation module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(EmailValidationConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(EmailValidationConstants.MODULE_PREFIX)]
	public interface IEmailValidationModule
	{
	}
}
