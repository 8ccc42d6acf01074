// Stand-in for System.Security.Cryptography.ProtectedMemory and MemoryProtectionScope (Windows DPAPI memory
// protection, which throws PlatformNotSupportedException under Mono). It encrypts the buffer in place with
// AES under a key made once per process, so protected secrets are unreadable in memory and the code that
// keeps them (Credential, AsperaCredential) runs here unchanged.
namespace System.Security.Cryptography
{
	/// <summary>
	/// Who may unprotect a buffer. This stand-in protects for the process in every scope.
	/// </summary>
	public enum MemoryProtectionScope
	{
		SameProcess = 0,
		CrossProcess = 1,
		SameLogon = 2
	}

	/// <summary>
	/// Protects and unprotects buffers in place; their length must be a multiple of 16 bytes.
	/// </summary>
	public static class ProtectedMemory
	{
		private const int BlockSize = 16;

		private static readonly byte[] Key = CreateKey();

		public static void Protect(byte[] userData, MemoryProtectionScope scope)
		{
			Transform(userData, true);
		}

		public static void Unprotect(byte[] encryptedData, MemoryProtectionScope scope)
		{
			Transform(encryptedData, false);
		}

		private static void Transform(byte[] data, bool encrypt)
		{
			if (data == null)
			{
				throw new ArgumentNullException(nameof(data));
			}

			if (data.Length % BlockSize != 0)
			{
				throw new CryptographicException("The data length must be a multiple of 16 bytes.");
			}

			using (var aes = Aes.Create())
			{
				aes.Key = Key;
				aes.Mode = CipherMode.ECB;
				aes.Padding = PaddingMode.None;
				using (ICryptoTransform transform = encrypt ? aes.CreateEncryptor() : aes.CreateDecryptor())
				{
					byte[] result = transform.TransformFinalBlock(data, 0, data.Length);
					Buffer.BlockCopy(result, 0, data, 0, result.Length);
					Array.Clear(result, 0, result.Length);
				}
			}
		}

		private static byte[] CreateKey()
		{
			var key = new byte[32];
			using (var random = RandomNumberGenerator.Create())
			{
				random.GetBytes(key);
			}

			return key;
		}
	}
}
