/*
 * Data-free marker attribute for properties, allowed once per property.
 */
using System;

namespace Relativity.Services.Exceptions
{
	[AttributeUsage(AttributeTargets.Property, AllowMultiple = false)]
	public class FaultSafeAttribute : Attribute
	{
		public FaultSafeAttribute()
		{
		}
	}
}
