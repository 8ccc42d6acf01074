using System;
using System.IO;
using Relativity.Transfer.Enumeration.Native;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// The file system calls of the native enumeration.
	/// </summary>
	internal interface INativeMethods
	{
		/// <summary>
		/// Starts a directory search and fills <paramref name="data"/> with the first entry found.
		/// </summary>
		/// <param name="fileName">The search pattern, e.g. a directory path followed by "\*".</param>
		/// <param name="data">The entry found.</param>
		/// <returns>The search handle; an invalid handle when nothing was found.</returns>
		SafeFindHandle FindFirstFile(string fileName, NativeFindData data);

		/// <summary>
		/// Fills <paramref name="lpFindFileData"/> with the next entry of a search.
		/// </summary>
		/// <returns>Value <c>false</c> when no entry is left or the call failed.</returns>
		bool FindNextFile(SafeFindHandle hndFindFile, NativeFindData lpFindFileData);

		/// <summary>
		/// Closes a search handle.
		/// </summary>
		bool FindClose(IntPtr handle);

		/// <summary>
		/// Gets the attributes of a file or directory; 0xFFFFFFFF when it does not exist.
		/// </summary>
		uint GetFileAttributes(string lpFileName);

		/// <summary>
		/// Opens or creates a file, returning its handle with the error code of the call.
		/// </summary>
		NativeCreateFileResult CreateFileW(string filename, FileAccess access, FileShare share, IntPtr securityAttributes, FileMode creationDisposition, FileAttributes flagsAndAttributes, IntPtr templateFile);
	}
}
