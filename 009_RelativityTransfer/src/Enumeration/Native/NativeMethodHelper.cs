/*
 * Interprets native find data and file attributes. It joins split 32-bit size and timestamp halves
 * into 64-bit values and tests the directory and symbolic-link flags. It also checks whether a
 * path exists as a file or a directory by calling GetFileAttributes on a long-prefixed path.
 */
using Relativity.Transfer.Enumeration.Helpers;
using System;
using System.IO;

namespace Relativity.Transfer.Enumeration.Native
{
	internal static class NativeMethodHelper
	{
		/// <summary>
		/// GetFileAttributes returns this on failure, so a missing path reads as not existing.
		/// </summary>
		private const uint _NULL_ATTRIBUTE = 0xFFFFFFFF;

		public static long ToSize(NativeFindData findData)
		{
			return CombineHighLowInts(findData.nFileSizeHigh, findData.nFileSizeLow);
		}

		public static DateTime ToDateTime(NativeFindData findData)
		{
			// FromFileTime treats the combined value as a FILETIME and returns local time.
			return DateTime.FromFileTime(ToFileTime(findData));
		}

		internal static long ToFileTime(NativeFindData findData)
		{
			return CombineHighLowInts(findData.ftLastWriteTime_dwHighDateTime, findData.ftLastWriteTime_dwLowDateTime);
		}

		public static bool IsDirectory(NativeFindData findData)
		{
			return findData.dwFileAttributes.IsDirectory();
		}

		public static bool IsSymbolicLink(NativeFindData findData)
		{
			return findData.dwFileAttributes.IsSymbolicLink();
		}

		public static bool FileExists(string path)
		{
			// A path that already starts with \\?\, including \\?\UNC, is used as it is.
			string longPath = path.StartsWith(LongPathHelper._LONG_LOCAL_PATH_PREFIX) ? path : LongPathHelper.ToLongPath(path);
			uint attributes = NativeMethodsFactory.Create().GetFileAttributes(longPath);
			return attributes != _NULL_ATTRIBUTE && !HasDirectoryFlag(attributes);
		}

		public static bool DirectoryExists(string path)
		{
			string longPath = path.StartsWith(LongPathHelper._LONG_LOCAL_PATH_PREFIX) ? path : LongPathHelper.ToLongPath(path);
			uint attributes = NativeMethodsFactory.Create().GetFileAttributes(longPath);
			return attributes != _NULL_ATTRIBUTE && HasDirectoryFlag(attributes);
		}

		public static bool IsDotOrTwoDotPath(NativeFindData findData)
		{
			if (string.IsNullOrEmpty(findData.cFileName))
			{
				return false;
			}

			//check for '.' and '..'
			return findData.cFileName[0] == '.' && (findData.cFileName.Length == 1 || (findData.cFileName[1] == '.' && findData.cFileName.Length == 2));
		}

		private static long CombineHighLowInts(uint high, uint low)
		{
			// Low is unsigned, so it is widened without sign extension. Example: high 1 and low 5
			// give 4294967301.
			return ((long)high << 32) | low;
		}

		private static bool HasDirectoryFlag(uint attributes)
		{
			return ((FileAttributes)attributes).IsDirectory();
		}
	}
}
