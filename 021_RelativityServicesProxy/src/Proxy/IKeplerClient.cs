using System.Collections.Generic;
using System.Reflection;
using System.Threading.Tasks;

namespace Relativity.Services.Proxy
{
	/// <summary>
	/// Carries one call on a service interface method to the server; the arguments are keyed by parameter name.
	/// </summary>
	public interface IKeplerClient
	{
		Task CallKeplerVoid(MethodInfo method, IDictionary<string, object> requestData);

		Task<T> CallKeplerWithResult<T>(MethodInfo method, IDictionary<string, object> requestData);
	}

	/// <summary>
	/// Stands for the result of a call whose method returns a plain <see cref="Task"/>.
	/// </summary>
	public class NoKeplerResult
	{
	}
}
