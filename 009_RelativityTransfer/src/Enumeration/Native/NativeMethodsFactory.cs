/*
 * Returns a new INativeMethods implementation on every call; nothing is cached.
 */
using Relativity.Transfer.Enumeration.Interfaces;

namespace Relativity.Transfer.Enumeration.Native
{
	internal static class NativeMethodsFactory
	{
		public static INativeMethods Create()
		{
			return new NativeMethodsImpl();
		}
	}
}
