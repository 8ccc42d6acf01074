/*
 * Declares the Win32 entry points behind the native enumeration. A search starts with
 * FindFirstFile, continues with FindNextFile until it returns false, and its handle is finally
 * closed. GetFileAttributes and CreateFileW serve single-path checks.
 */
using Microsoft.Win32.SafeHandles;
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace Relativity.Transfer.Enumeration.Native
{
	/// <summary>
	/// The kernel32 calls of the native enumeration. Under Mono, the assembly's dllmap
	/// (Relativity.Transfer.dll.config) points "kernel32" at the stand-in library of stubs/Kernel32.
	/// </summary>
	internal static class NativeMethods
	{
		private const string Kernel32 = "kernel32";

		/// <summary>
		/// The entry point is named explicitly so the wide-character version is bound. [In, Out]
		/// copies the fields the call fills back into the managed object. With SetLastError,
		/// Marshal.GetLastWin32Error can read the cause of a failure after the call.
		/// </summary>
		[DllImport(Kernel32, EntryPoint = "FindFirstFileW", CharSet = CharSet.Unicode, SetLastError = true)]
		internal static extern SafeFindHandle FindFirstFile(string fileName, [In, Out] NativeFindData data);

		/// <summary>
		/// Win32 BOOL is a 4-byte integer, so it is marshaled as UnmanagedType.Bool, not as a
		/// 1-byte value.
		/// </summary>
		[DllImport(Kernel32, EntryPoint = "FindNextFileW", CharSet = CharSet.Unicode, SetLastError = true)]
		[return: MarshalAs(UnmanagedType.Bool)]
		internal static extern bool FindNextFile(SafeFindHandle hndFindFile, [In, Out] NativeFindData lpFindFileData);

		[DllImport(Kernel32, SetLastError = true)]
		[return: MarshalAs(UnmanagedType.Bool)]
		internal static extern bool FindClose(IntPtr handle);

		[DllImport(Kernel32, EntryPoint = "GetFileAttributesW", CharSet = CharSet.Unicode, SetLastError = true)]
		internal static extern uint GetFileAttributes(string lpFileName);

		/// <summary>
		/// Each enum argument is passed as its raw 32-bit value. The returned SafeFileHandle closes
		/// the handle when it is disposed.
		/// </summary>
		[DllImport(Kernel32, CharSet = CharSet.Unicode, SetLastError = true)]
		internal static extern SafeFileHandle CreateFileW(
			[MarshalAs(UnmanagedType.LPWStr)] string filename,
			[MarshalAs(UnmanagedType.U4)] FileAccess access,
			[MarshalAs(UnmanagedType.U4)] FileShare share,
			IntPtr securityAttributes,
			[MarshalAs(UnmanagedType.U4)] FileMode creationDisposition,
			[MarshalAs(UnmanagedType.U4)] FileAttributes flagsAndAttributes,
			IntPtr templateFile);
	}
}
