/*
 * Forwards each INativeMethods call to the matching declaration in NativeMethods, so callers
 * depend on the interface rather than on the static imports.
 */
using Microsoft.Win32.SafeHandles;
using Relativity.Transfer.Enumeration.Interfaces;
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Runtime.InteropServices;

namespace Relativity.Transfer.Enumeration.Native
{
	[ExcludeFromCodeCoverage]
	internal sealed class NativeMethodsImpl : INativeMethods
	{
		public SafeFindHandle FindFirstFile(string fileName, [In, Out] NativeFindData data)
		{
			return NativeMethods.FindFirstFile(fileName, data);
		}

		public bool FindNextFile(SafeFindHandle hndFindFile, [In, Out, MarshalAs(UnmanagedType.LPStruct)] NativeFindData lpFindFileData)
		{
			return NativeMethods.FindNextFile(hndFindFile, lpFindFileData);
		}

		public bool FindClose(IntPtr handle)
		{
			return NativeMethods.FindClose(handle);
		}

		public uint GetFileAttributes(string lpFileName)
		{
			return NativeMethods.GetFileAttributes(lpFileName);
		}

		public NativeCreateFileResult CreateFileW(
			[MarshalAs(UnmanagedType.LPWStr)] string filename,
			[MarshalAs(UnmanagedType.U4)] FileAccess access,
			[MarshalAs(UnmanagedType.U4)] FileShare share,
			IntPtr securityAttributes,
			[MarshalAs(UnmanagedType.U4)] FileMode creationDisposition,
			[MarshalAs(UnmanagedType.U4)] FileAttributes flagsAndAttributes,
			IntPtr templateFile)
		{
			SafeFileHandle handle = NativeMethods.CreateFileW(filename, access, share, securityAttributes, creationDisposition, flagsAndAttributes, templateFile);
			// Read immediately after CreateFileW, because later interop calls on this thread may
			// overwrite the last error.
			int lastWin32Error = Marshal.GetLastWin32Error();
			// The handle is returned even when the call failed, so callers check ErrorCode and
			// still dispose Handle.
			return new NativeCreateFileResult(handle, lastWin32Error);
		}
	}
}
