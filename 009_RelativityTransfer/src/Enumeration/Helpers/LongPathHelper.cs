/*
 * Turns paths into forms the Win32 file APIs accept, adding the \\?\ prefix once a path reaches
 * the 260-character limit.
 */
namespace Relativity.Transfer.Enumeration.Helpers
{
	internal static class LongPathHelper
	{
		private const int _MAX_PATH = 260;
		private const string _UNC_PATH_PREFIX = @"\";
		internal const string _LONG_LOCAL_PATH_PREFIX = @"\\?\";
		internal const string _LONG_REMOTE_PATH_PREFIX = @"\\?\UNC";

		public static string ToNativeFormat(string path)
		{
			// The wildcard lists a directory's contents, and the length check includes it.
			path += @"\*";
			if (path.Length < _MAX_PATH)
			{
				return path;
			}

			return ToLongPath(path);
		}

		public static string ToLongPath(string path)
		{
			if (IsRemotePath(path))
			{
				// Drops one leading backslash, so \\server\share becomes \\?\UNC\server\share.
				return _LONG_REMOTE_PATH_PREFIX + path.Substring(1);
			}

			return _LONG_LOCAL_PATH_PREFIX + path;
		}

		private static bool IsRemotePath(string path)
		{
			return path.StartsWith(_UNC_PATH_PREFIX);
		}
	}
}
