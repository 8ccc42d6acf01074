using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.Field
{
	/// <summary>
	/// The field module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[RoutePrefix(FieldConstants.MODULE_PREFIX)]
	public interface IFieldModule
	{
	}
}
