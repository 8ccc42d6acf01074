using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.MassOperation
{
	/// <summary>
	/// The mass operation module: the hub of this namespace's services' long-running calls is named after it.
	/// </summary>
	[ServiceModule(MassOperationConstants.MASS_OPERATION_MODULE_NAME)]
	public interface IMassOperationModule
	{
	}
}
