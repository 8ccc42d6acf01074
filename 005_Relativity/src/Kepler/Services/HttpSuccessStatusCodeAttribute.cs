/*
 * Method attribute holding one HttpStatusCode. AllowMultiple is false, so a method carries at most
 * one such code.
 */
using System;
using System.Net;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
	public class HttpSuccessStatusCodeAttribute : Attribute
	{
		public HttpStatusCode StatusCode { get; set; }

		public HttpSuccessStatusCodeAttribute(HttpStatusCode statusCode)
		{
			this.StatusCode = statusCode;
		}
	}
}
