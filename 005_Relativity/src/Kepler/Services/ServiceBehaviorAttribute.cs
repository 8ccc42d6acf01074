/*
 * Repeatable attribute for classes or methods. It carries a name and an optional argument, which
 * is null when omitted.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Method, AllowMultiple = true)]
	public class ServiceBehaviorAttribute : System.Attribute
	{
		public string Name { get; set; }
		public string Argument { get; set; }

		public ServiceBehaviorAttribute(string name, string argument = null)
		{
			this.Name = name;
			this.Argument = argument;
		}
	}
}
