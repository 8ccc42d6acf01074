/*
 * Interface attribute, allowed once per interface, holding a single settable Audience value.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Interface, AllowMultiple = false)]
	public class ServiceAudienceAttribute : Attribute
	{
		public Audience Audience { get; set; }

		public ServiceAudienceAttribute(Audience audience)
		{
			this.Audience = audience;
		}
	}
}
