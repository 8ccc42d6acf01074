/*
 * Data-free marker attribute for methods, named for the HTTP POST verb.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Method)]
	public class HttpPostAttribute : Attribute
	{
	}
}
