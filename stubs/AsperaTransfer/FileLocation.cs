// Stand-in for the FASP transfer SDK's file locations (Aspera.Transfer, not served): a local side, and
// a remote side whose host is a folder on this machine named by a file: URL.
namespace Aspera.Transfer
{
	using System;
	using System.Collections.Generic;

	/// <summary>One side of a job order, with the files given when the order is made.</summary>
	public abstract class FileLocation
	{
		private readonly List<KeyValuePair<string, string>> paths = new List<KeyValuePair<string, string>>();

		/// <summary>Gets the files given with the order: the source path and the target name (or null).</summary>
		internal IReadOnlyList<KeyValuePair<string, string>> Paths => this.paths;

		public void addPath(string path)
		{
			this.addPath(path, null);
		}

		public void addPath(string path, string targetName)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path));
			}

			this.paths.Add(new KeyValuePair<string, string>(path, targetName));
		}
	}

	/// <summary>This machine's file system.</summary>
	public class LocalFileLocation : FileLocation
	{
	}

	/// <summary>The remote host and the account that signs in to it.</summary>
	public class RemoteFileLocation : FileLocation
	{
		public RemoteFileLocation(string host, string user, string password)
		{
			this.Host = host;
			this.User = user;
			this.Password = password;
		}

		public RemoteFileLocation(string host, string user, string privateKeyFile, string passphrase)
		{
			this.Host = host;
			this.User = user;
			this.PrivateKeyFile = privateKeyFile;
			this.Passphrase = passphrase;
		}

		internal string Host { get; }

		internal string User { get; }

		internal string Password { get; }

		internal string PrivateKeyFile { get; }

		internal string Passphrase { get; }

		/// <summary>
		/// Maps a path on the host to this machine: the host is a <c>file:</c> URL whose folder is the
		/// host's root, and the path (either slash) is taken under it.
		/// </summary>
		/// <returns>The local path, or null when the host names no folder of this machine.</returns>
		internal string ResolveRoot()
		{
			Uri uri;
			if (!Uri.TryCreate(this.Host, UriKind.Absolute, out uri) || !uri.IsFile || !System.IO.Directory.Exists(uri.LocalPath))
			{
				return null;
			}

			return uri.LocalPath;
		}

		internal static string Combine(string root, string remotePath)
		{
			string relative = remotePath.Replace('\\', '/').TrimStart('/');
			return System.IO.Path.Combine(root, relative.Replace('/', System.IO.Path.DirectorySeparatorChar));
		}
	}
}
