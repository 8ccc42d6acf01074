/*
 * Class attribute tying an exception class to an HttpStatusCode, as the exception types here use
 * it. By default, subclasses inherit it.
 */
using System;
using System.Net;

namespace Relativity.Services.Exceptions
{
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
	public class FaultCodeAttribute : Attribute
	{
		public HttpStatusCode StatusCode { get; set; }

		public FaultCodeAttribute(HttpStatusCode statusCode)
		{
			this.StatusCode = statusCode;
		}
	}
}
