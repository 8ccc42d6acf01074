/*
 * Method attribute storing a template string that is set in the constructor and read-only
 * afterwards.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Method)]
	public class RouteAttribute : Attribute
	{
		public RouteAttribute(string template)
		{
			this.Template = template;
		}

		public string Template
		{
			get;
			private set;
		}
	}
}
