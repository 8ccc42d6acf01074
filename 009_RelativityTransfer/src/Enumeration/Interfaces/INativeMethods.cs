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
		SafeFindHandle FindFirstFile(string fileName, NativeFindData data);

		bool FindNextFile(SafeFindHandle hndFindFile, NativeFindData lpFindFileData);

		bool FindClose(IntPtr handle);

		uint GetFileAttributes(string lpFileName);

		NativeCreateFileResult CreateFileW(string filename, FileAccess access, FileShare share, IntPtr securityAttributes, FileMode creationDisposition, FileAttributes flagsAndAttributes, IntPtr templateFile);
	}
}
