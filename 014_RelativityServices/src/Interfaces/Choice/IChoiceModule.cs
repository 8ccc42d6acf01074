using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.Choice
{
	/// <summary>
	/// The choice module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[RoutePrefix(ChoiceConstants.MODULE_PREFIX)]
	public interface IChoiceModule
	{
	}
}
