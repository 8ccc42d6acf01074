using System;

namespace Relativity.Kepler.Services
{
	/// <summary>
	/// This attribute specifies that the service can be called without authentication, typically used on health probes included with a service.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method | AttributeTargets.Interface)]
	public class AllowAnonymousAttribute : Attribute
	{
	}
}
