/*
 * Class attribute holding one read-only identifier string. It is allowed once per class and is not
 * inherited by subclasses.
 */
using System;

namespace Relativity.Services.Exceptions
{
	[AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
	public class ExceptionIdentifierAttribute : System.Attribute
	{
		public string Identifier { get; }

		public ExceptionIdentifierAttribute(string identifier)
		{
		   Identifier = identifier;
		}
	}
}
