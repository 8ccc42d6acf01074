/*
 * Converts between the forward-slash paths Aspera uses and local paths.
 */
namespace Relativity.Transfer.Aspera
{
	using System;
	using System.IO;

	internal static class AsperaPathHelper
	{
		public static string CombineUnix(string path, string item)
		{
			return $"{path}/{item}";
		}

		public static string Convert(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path));
			}

			return path.Replace('/', Path.DirectorySeparatorChar);
		}

		/// <summary>
		/// Unifies separators, trims slashes, then adds one leading slash: "a\\b\\" becomes "/a/b",
		/// and null or empty becomes "/".
		/// </summary>
		public static string NormalizePath(string path)
		{
			if (!string.IsNullOrEmpty(path))
			{
				path = path.Replace('\\', '/');
				path = path.TrimStart('/');
				path = path.TrimEnd('/');
			}

			path = $"/{path}";

			return path;
		}
	}
}
