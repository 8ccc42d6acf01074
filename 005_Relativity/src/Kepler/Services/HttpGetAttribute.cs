/*
 * Data-free marker attribute for methods, named for the HTTP GET verb.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Method)]
	public class HttpGetAttribute : Attribute
	{
	}
}
