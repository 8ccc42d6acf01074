using System;
using System.Net.Http;

namespace Relativity.Kepler.Services
{
	/// <summary>
	/// This attribute specifies that a response does not use given Formatter for serailization, and method return value emulates a body should instead be set with raw string data
	/// </summary>
	[AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
	public class StreamResponseContentAttribute : Attribute
	{
	}
}
