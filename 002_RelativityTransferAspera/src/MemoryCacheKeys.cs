using System;
using System.Security.Cryptography;
using System.Text;

using Relativity.Transfer.Resources;

namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Provides the keys for cached items.
	/// </summary>
	internal static class MemoryCacheKeys
	{
		/// <summary>
		/// The identifier used for Aspera credentials.
		/// </summary>
		private const string AsperaCredentialCacheId = "A468A41E-D321-473A-A800-ECBA4FBBEFDB";

		/// <summary>
		/// Computes the key used to cache Aspera's credentials from the Relativity Web API.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <exception cref="ArgumentNullException"><paramref name="connectionInfo" /> is <see langword="null" />.</exception>
		/// <exception cref="ArgumentException">
		///   <paramref name="connectionInfo" />.Host is <see langword="null" />.
		/// </exception>
		/// <returns>The key used for caching Aspera's credentials in a Relativity connection info object.</returns>
		public static string CreateAsperaCredentialKey(RelativityConnectionInfo connectionInfo)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			// A null host would leave the key without a server part.
			if (connectionInfo.Host == null)
			{
				throw new ArgumentException(CoreStrings.RelativityConnectionHostArgumentExceptionMessage, nameof(connectionInfo));
			}

			// The key combines the fixed cache id, workspace and host, so each workspace and
			// server pair gets its own entry. Host is interpolated through its string form, so
			// differing spellings of one server yield different keys.
			return ComputeHash($"{AsperaCredentialCacheId}.{connectionInfo.WorkspaceId}.{connectionInfo.Host}");
		}

		private static string ComputeHash(string value)
		{
			using (var sha256 = SHA256.Create())
			{
				// Upper-casing before hashing makes keys differing only in letter case map to the
				// same entry.
				var sb = new StringBuilder(value.ToUpperInvariant());
				byte[] bytes = sha256.ComputeHash(Encoding.UTF8.GetBytes(sb.ToString()));
				var hexStringBuilder = new StringBuilder(bytes.Length * 2);
				foreach (byte b in bytes)
				{
					// "X2" writes each byte as two upper-case hex digits, so the 32-byte SHA-256
					// digest always yields a 64-character key.
					hexStringBuilder.Append(b.ToString("X2"));
				}

				return hexStringBuilder.ToString().ToUpperInvariant();
			}
		}
	}
}
