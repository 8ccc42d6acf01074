/*
 * Data-free marker attribute that applies to an assembly, not to types or methods.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Assembly)]
	public class KeplerServiceDependencyAttribute : Attribute
	{
	}
}
