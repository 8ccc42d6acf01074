using System;
using System.Security.Cryptography;
using System.Text;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Generates a primary key for a file path.
	/// </summary>
	internal class PrimaryKeyGenerator : ITransferPathKeyGenerator
	{
		private static readonly object SyncRoot = new object();

		/// <summary>
		/// Creates a unique primary key.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <returns>A unique primary key.</returns>
		public static long CreateKey(TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			return CreateKey(path.SourcePath);
		}

		/// <summary>
		/// Creates a unique primary key.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <returns>A unique primary key.</returns>
		public static long CreateKey(string path)
		{
			if (string.IsNullOrEmpty(path))
			{
				throw new ArgumentNullException(nameof(path), CoreStrings.SourcePathArgumentExceptionMessage);
			}

			lock (SyncRoot)
			{
				using (var sha = SHA256.Create())
				{
					// Upper-casing first makes the key case-insensitive, so C:\A and c:\a get the
					// same key.
					string id = path.ToUpperInvariant();
					byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(id));
					// The key is the first 8 bytes of the hash, so different paths can collide,
					// though rarely.
					return BitConverter.ToInt64(hash, 0);
				}
			}
		}

		public long GetKey(string path)
		{
			return CreateKey(path);
		}

		public long GetKey(TransferPath path)
		{
			return CreateKey(path);
		}
	}
}
