using System;
using System.IO;

namespace Relativity.Transfer.Http.Extensions
{
	/// <summary>
	/// The http mode target path extension.
	/// </summary>
	internal static class HttpModeTargetPathExtension
	{
		/// <summary>
		/// The build target path.
		/// </summary>
		/// <param name="path">
		/// The path.
		/// </param>
		/// <returns>
		/// The <see cref="string"/>.
		/// </returns>
		/// <exception cref="ArgumentNullException">
		/// Provided path has not been set.
		/// </exception>
		/// <exception cref="ArgumentException">
		/// Provided path is not a download path or has neither source path nor target file name.
		/// </exception>
		public static string BuildTargetPath(this TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			// Only download paths are accepted, because the result is the local target file.
			if (path.Direction != TransferDirection.Download)
			{
				throw new ArgumentException();
			}

			// At least one name source is required; an explicit TargetFileName wins over the
			// source file's name.
			if (path.SourcePath == null && path.TargetFileName == null)
			{
				throw new ArgumentException();
			}

			// Evaluated even when TargetFileName is set; a null SourcePath gives a null name here,
			// which the ?? below replaces.
			var name = Path.GetFileName(path.SourcePath);
			var fileName = path.TargetFileName ?? name;

			// Path.Combine throws on a null TargetPath and returns fileName alone when fileName is
			// rooted.
			return Path.Combine(path.TargetPath, fileName);
		}
	}
}
