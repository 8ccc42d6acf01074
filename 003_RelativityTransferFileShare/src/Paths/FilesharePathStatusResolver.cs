using System;
using System.IO;
using Relativity.Transfer.Paths;

namespace Relativity.Transfer.FileShare.Paths
{
	/// <summary>
	/// Maps a file system exception to a path status, then passes it through the configuration's
	/// resolver, which has the final say (an error whose retry is off becomes fatal).
	/// </summary>
	internal class FilesharePathStatusResolver : IFilesharePathStatusResolver
	{
		private readonly IPathStatusResolver pathStatusResolver;

		public FilesharePathStatusResolver(IPathStatusResolver pathStatusResolver)
		{
			this.pathStatusResolver = pathStatusResolver ?? throw new ArgumentNullException(nameof(pathStatusResolver));
		}

		/// <inheritdoc />
		public TransferPathStatus Resolve(Exception exception)
		{
			return this.pathStatusResolver.Resolve(ResolveBasedOnException(exception));
		}

		/// <summary>
		/// Order matters: the not-found and long-path exceptions derive from IOException.
		/// </summary>
		private static TransferPathStatus ResolveBasedOnException(Exception exception)
		{
			if (exception is UnauthorizedAccessException)
			{
				return TransferPathStatus.PermissionsError;
			}

			if (exception is FileNotFoundException || exception is DirectoryNotFoundException)
			{
				return TransferPathStatus.FileNotFound;
			}

			// Invalid characters, a bad format or a path too long: the path itself is wrong.
			if (exception is ArgumentException || exception is NotSupportedException || exception is PathTooLongException)
			{
				return TransferPathStatus.BadPathError;
			}

			// A full disk fails every path that follows.
			if (exception is IOException && FileshareErrorHelper.IsDiskFull(exception))
			{
				return TransferPathStatus.Fatal;
			}

			if (ExceptionHelper.IsFatalException(exception))
			{
				return TransferPathStatus.Fatal;
			}

			// recoverable catch-all
			return TransferPathStatus.Failed;
		}
	}
}
