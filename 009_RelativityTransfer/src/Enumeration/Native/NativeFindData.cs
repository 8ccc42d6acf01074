/*
 * Describes one directory entry as the native find calls fill it in. Fields are laid out in
 * declaration order, so their order and types must match the native WIN32_FIND_DATA record.
 */
using System.IO;
using System.Runtime.InteropServices;

namespace Relativity.Transfer.Enumeration.Native
{
	/// <summary>
	/// The WIN32_FIND_DATA record the find calls fill: one directory entry.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	internal sealed class NativeFindData
	{
		/// <summary>
		/// Holds the directory flag, which tells a subdirectory apart from a file.
		/// </summary>
		public FileAttributes dwFileAttributes;
		public uint ftCreationTime_dwLowDateTime;
		public uint ftCreationTime_dwHighDateTime;
		public uint ftLastAccessTime_dwLowDateTime;
		public uint ftLastAccessTime_dwHighDateTime;
		public uint ftLastWriteTime_dwLowDateTime;
		public uint ftLastWriteTime_dwHighDateTime;
		/// <summary>
		/// The size is split into two 32-bit halves: size = (high &lt;&lt; 32) | low. For example,
		/// high 1 and low 0 give 4294967296 bytes.
		/// </summary>
		public uint nFileSizeHigh;
		public uint nFileSizeLow;
		public int dwReserved0;
		public int dwReserved1;

		/// <summary>
		/// A fixed inline buffer of 260 UTF-16 characters.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
		public string cFileName;

		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 14)]
		public string cAlternateFileName;
	}
}
