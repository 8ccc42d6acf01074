/*
 * Owns a search handle from FindFirstFile and closes it with FindClose on release; zero and -1
 * count as invalid.
 */
using Microsoft.Win32.SafeHandles;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;

namespace Relativity.Transfer.Enumeration.Native
{
	[ExcludeFromCodeCoverage]
	internal sealed class SafeFindHandle : SafeHandleZeroOrMinusOneIsInvalid
	{
		[SecurityPermission(SecurityAction.Demand, UnmanagedCode = true)]
		internal SafeFindHandle() : base(true)
		{
		}

		protected override bool ReleaseHandle()
		{
			return NativeMethodsFactory.Create().FindClose(this.handle);
		}
	}
}
