/*
 * Pairs a CreateFileW handle with the Win32 error code read right after that call.
 */
using Microsoft.Win32.SafeHandles;

namespace Relativity.Transfer.Enumeration.Native
{
	internal class NativeCreateFileResult
	{
		public NativeCreateFileResult(SafeFileHandle handle, int errorCode)
		{
			this.Handle = handle;
			this.ErrorCode = errorCode;
		}

		internal SafeFileHandle Handle { get; }

		internal int ErrorCode { get; }
	}
}
