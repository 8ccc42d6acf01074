using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.ObjectRules
{
	/// <summary>
	/// The object rules module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[RoutePrefix(ObjectRuleConstants.MODULE_PREFIX)]
	public interface IObjectRulesModule
	{
	}
}
