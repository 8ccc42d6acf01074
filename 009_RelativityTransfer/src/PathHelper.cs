using System;
using System.IO;

namespace Relativity.Transfer
{
	/// <summary>
	/// Provides common methods related to file paths
	/// </summary>
	public static class PathHelper
	{

		/// <summary>
		/// Gets the maximum supported path length (248).
		/// </summary>
		public const int MaxSupportedPathLength = 248;

		/// <summary>
		/// Gets the maximum supported path length to display in the UI (200).
		/// </summary>
		public const int MaxDisplayedPathLength = MaxSupportedPathLength - 48;

		private const int WindowsAppendFileNameLength = 12;

		/// <summary>
		/// Windows MAX_PATH; 260 minus the 12 reserved for an appended 8.3 file name gives the 248
		/// supported limit.
		/// </summary>
		private const int WindowsMaxPathLength = 260;

		private const char WindowsPathSeparator = '\\';

		private const char UnixPathSeparator = '/';

		private const string UncLongPathPrefix = @"\\?\";

		/// <summary>
		/// Gets the UNC signature.
		/// </summary>
		public static readonly string UncSignature = string.Empty.PadLeft(2, Path.DirectorySeparatorChar);

		/// <summary>
		/// Gets the Unix signature.
		/// </summary>
		public static readonly string UnixSignature = UnixPathSeparator.ToString();

		/// <summary>
		/// Combines the specified UNC paths.
		/// </summary>
		/// <param name="path1">The path1.</param>
		/// <param name="path2">The path2.</param>
		/// <returns>The combined unc path.</returns>
		/// <exception cref="System.ArgumentNullException">
		/// path1 is null/empty.
		/// or
		/// path2 is null/empty.
		/// </exception>
		public static string CombineUnc(string path1, string path2)
		{
			if (string.IsNullOrEmpty(path1))
			{
				throw new ArgumentNullException(nameof(path1));
			}

			if (string.IsNullOrEmpty(path2))
			{
				throw new ArgumentNullException(nameof(path2));
			}

			// Optional clean-up step: prevent combining UNC paths from URIs.
			NormalizePath(ref path1);
			NormalizePath(ref path2);

			// Prevent unusual results from Path.Combine
			path1 = TrimTrailingSlash(path1);
			// Path.Combine returns the second argument alone when it is rooted, so a leading slash
			// on path2 would discard path1 entirely.
			path2 = TrimLeadingSlash(path2);

			return Path.Combine(path1, path2);
		}

		/// <summary>
		/// Combines the unix file paths.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <param name="item">The item.</param>
		/// <returns>A unix file path.</returns>
		/// <exception cref="ArgumentNullException">
		/// path is null/empty.
		/// </exception>
		public static string CombineUnix(string path, string item)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path));
			}

			// The item is appended as is; only the base path is normalized, so an item with
			// backslashes keeps them.
			return NormalizeUnixPath(path) + UnixPathSeparator + item;
		}

		/// <summary>
		/// Determines whether the specified path is a UNC path.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns><c>true</c> if the specified path is a UNC path; otherwise, <c>false</c>.</returns>
		public static bool IsUncPath(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				return false;
			}

			NormalizePath(ref path);

			return !string.IsNullOrEmpty(path) && path.StartsWith(UncSignature, StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Determines whether the specified path is Unix based.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns><c>true</c> if the specified path is Unix based; otherwise, <c>false</c>.</returns>
		public static bool IsUnixPath(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				return false;
			}

			// Any path starting with a forward slash counts as Unix, including one such as
			// //server/share.
			return !string.IsNullOrEmpty(path) && path.StartsWith(UnixSignature, StringComparison.OrdinalIgnoreCase);
		}

		/// <summary>
		/// Normalizes the path.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <remarks>
		/// The <paramref name="path" /> parameter is modified if it was a URI in the form [file://][host]/path.
		/// </remarks>
		public static void NormalizePath(ref string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				return;
			}

			if (!path.StartsWith(Uri.UriSchemeFile + "://", StringComparison.OrdinalIgnoreCase))
			{
				return;
			}

			try
			{
				// Convert all forward slashes to back slashes, but fails if the given fullPath is UNC (e.g. //sdfsdf/)
				Uri uri = new Uri(path, UriKind.RelativeOrAbsolute);
				// LocalPath converts the URI into a local or UNC path with platform separators; on
				// a parse failure path is left as it was.
				path = uri.LocalPath;
			}
			catch (ArgumentException)
			{
			}
			catch (UriFormatException)
			{
			}
		}

		/// <summary>
		/// Gets the target path from the specified source path, target path, and target file name.
		/// </summary>
		/// <param name="sourcePath">The source file path.</param>
		/// <param name="targetPath">The target path.</param>
		/// <param name="targetFileName">The target file name.</param>
		/// <returns>A target file path.</returns>
		public static string GetTargetFilePath(string sourcePath, string targetPath, string targetFileName)
		{
			// An explicit target file name wins; otherwise the source file name is reused.
			string filename = !string.IsNullOrEmpty(targetFileName) ? targetFileName : Path.GetFileName(sourcePath);
			return IsUnixPath(targetPath) ? CombineUnix(targetPath, filename) : Path.Combine(targetPath, filename);
		}

		/// <summary>
		/// Replaces the back slashes with forward slashes.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>The file path with back slashes replaced with forward slashes.</returns>
		/// <exception cref="ArgumentNullException">
		/// path is null/empty.
		/// </exception>
		public static string ToUnixPath(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path));
			}

			return path.Replace(WindowsPathSeparator, UnixPathSeparator);
		}

		/// <summary>
		/// Replaces the forward slashes with back slashes.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>The file path with forward slashes replaced with back slashes.</returns>
		/// <exception cref="ArgumentNullException">
		/// path is null/empty.
		/// </exception>
		public static string ToWindowsPath(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path));
			}

			return path.Replace(UnixPathSeparator, WindowsPathSeparator);
		}

		/// <summary>
		/// Trims the leading back/forward slash in the path string.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>The path with the leading back/forward slash is missing.</returns>
		public static string TrimLeadingSlash(string path)
		{
			// Returns an empty string, never null, for null or empty input.
			return string.IsNullOrEmpty(path) ? string.Empty : path.TrimStart(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
		}

		/// <summary>
		/// Trims the trailing back/forward slash in the path string.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>The path with the trailing back/forward slash is missing.</returns>
		public static string TrimTrailingSlash(string path)
		{
			return string.IsNullOrEmpty(path) ? string.Empty : path.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
		}

		/// <summary>
		/// Gets a relative directory path from the specified file path.
		/// </summary>
		/// <param name="file">The file path.</param>
		/// <returns>A relative directory path as a string.</returns>
		public static string GetRelativePathDirectory(string file)
		{
			if (string.IsNullOrEmpty(file))
			{
				return UnixPathSeparator.ToString();
			}

			int i;
			// Walks backward to the last forward slash; backslashes are not treated as separators
			// here.
			for (i = file.Length; i > 0 && file[--i] != UnixPathSeparator;)
			{
			}

			// For example a/b/c.txt gives a/b; a name with no slash or a slash only at index 0
			// gives the root.
			return i < 1 ? UnixPathSeparator.ToString() : file.Substring(0, i);
		}

		/// <summary>
		/// Normalizes the unix path.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns>A normalized unix path.</returns>
		/// <remarks>
		/// All leading and trailing slashes are removed. A leading slash is added.
		/// </remarks>
		public static string NormalizeUnixPath(string path)
		{
			if (!string.IsNullOrEmpty(path))
			{
				// Backslashes are converted first so the trims catch both separator styles.
				path = ToUnixPath(path);
				path = path.TrimStart(UnixPathSeparator);
				path = path.TrimEnd(UnixPathSeparator);
			}

			// A leading slash is always added.
			path = UnixPathSeparator + path;

			return path;
		}

		internal static string CheckAddLongPathPrefix(string path)
		{
			// Don't bother without an input string.
			if (string.IsNullOrEmpty(path))
			{
				return path;
			}

			// Don't add the long path prefix to paths already having the prefix.
			if (path.StartsWith(UncLongPathPrefix, StringComparison.OrdinalIgnoreCase))
			{
				return path;
			}

			// Don't add prefix to paths under max path limits.
			if (path.Length <= MaxSupportedPathLength)
			{
				// The threshold is 248 rather than 260 so that a file name can still be appended
				// without crossing MAX_PATH.
				return path;
			}

			return ForceAddLongPathPrefix(path);
		}

		internal static string ForceAddLongPathPrefix(string path)
		{
			// Don't bother without an input string.
			if (string.IsNullOrEmpty(path))
			{
				return path;
			}

			// Don't add the long path prefix to paths already having the prefix.
			if (path.StartsWith(UncLongPathPrefix, StringComparison.OrdinalIgnoreCase))
			{
				return path;
			}

			// Add the long network UNC path prefix.
			if (path.StartsWith(@"\\", StringComparison.OrdinalIgnoreCase))
			{
				// For example \\server\share becomes \\?\UNC\server\share; the two leading
				// backslashes are replaced, not kept.
				return UncLongPathPrefix + @"UNC\" + path.Substring(2);
			}

			// Add the local long path prefix.
			return UncLongPathPrefix + path;
		}

		internal static string ForceRemoveLongPathPrefix(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				return path;
			}

			// Only paths having the prefix are changed.
			if (!path.StartsWith(UncLongPathPrefix, StringComparison.OrdinalIgnoreCase))
			{
				return path;
			}

			// Remove the network prefix.
			if (path.StartsWith(UncLongPathPrefix + @"UNC\", StringComparison.OrdinalIgnoreCase))
			{
				// The added 4 is the length of UNC\, so \\?\UNC\server\share turns back into
				// \\server\share.
				return @"\\" + path.Substring(UncLongPathPrefix.Length + 4);
			}

			// The path had a normal prefix.
			return path.Substring(UncLongPathPrefix.Length);
		}
	}
}
