using System;

namespace Relativity.Kepler.Services
{
	/// <summary>
	/// Class-level marker with no data: the class maps its properties to storage through
	/// DataLocation entries.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = true)]
	public class PDVMagicAttribute : Attribute
	{
	}
}
