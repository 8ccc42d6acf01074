/*
 * Interface attribute, allowed once per interface, holding a single settable name string.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Interface, AllowMultiple = false)]
	public class WebServiceAttribute : Attribute
	{
		public string Name { get; set; }

		public WebServiceAttribute(string name)
		{
			this.Name = name;
		}
	}
}
