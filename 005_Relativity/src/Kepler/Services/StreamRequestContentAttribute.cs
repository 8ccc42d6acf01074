using System;
using System.Net.Http;

namespace Relativity.Kepler.Services
{
	/// <summary>
	/// This attribute specifies that an incoming request does not use given Formatter for deserailization, and method parameter emulates a body should instead be set raw string data
	/// </summary>
	[AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
	public class StreamRequestContentAttribute : Attribute
	{
	}
}
