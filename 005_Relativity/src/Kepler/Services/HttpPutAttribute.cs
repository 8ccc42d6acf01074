/*
 * Data-free marker attribute for methods, named for the HTTP PUT verb.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Method)]
	public class HttpPutAttribute : Attribute
	{
	}
}
