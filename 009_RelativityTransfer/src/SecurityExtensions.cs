/*
 * Pads ASCII strings to 16-byte blocks, encrypts them in place with ProtectedMemory and later
 * decrypts them and strips the padding, with both directions reading the same scope from
 * GlobalSettings.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace Relativity.Transfer
{
	[DebuggerStepThrough]
	internal static class SecurityExtensions
	{
		private const int DefaultBlockSize = 16;

		public static IEnumerable<byte> ProtectData(this string value)
		{
			var data = CreatePaddedBytes(value, DefaultBlockSize).ToArray();
			ProtectedMemory.Protect(data, GlobalSettings.Instance.MemoryProtectionScope);
			return data;
		}

		public static string UnprotectData(this IEnumerable<byte> value)
		{
			if (value == null)
				return string.Empty;

			var data = value.ToArray();
			byte[] dest = new byte[data.Length];
			System.Array.Copy(data, dest, data.Length);

			ProtectedMemory.Unprotect(dest, GlobalSettings.Instance.MemoryProtectionScope);

			return RemovePadding(Encoding.ASCII.GetString(dest));
		}

		private static IEnumerable<byte> CreatePaddedBytes(string value, int blockSize)
		{
			if (string.IsNullOrEmpty(value))
				return new byte[blockSize];

			// Adds one block beyond the whole blocks, so a 20-character value gets 32 bytes and a
			// 16-character value also gets 32, always leaving at least one trailing zero byte.
			var bytes = new byte[(value.Length / blockSize + 1) * blockSize];

			Encoding.ASCII.GetBytes(value).CopyTo(bytes, 0);

			return bytes.ToList();
		}

		private static string RemovePadding(string value)
		{
			if (string.IsNullOrEmpty(value))
				return value;

			// Cuts at the first zero byte, which the padding from CreatePaddedBytes supplies.
			var index = value.IndexOf('\0');

			return value.Remove(index);
		}
	}
}
