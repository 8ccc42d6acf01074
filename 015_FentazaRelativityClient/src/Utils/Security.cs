using System;
using System.Security.Cryptography;
using System.Text;

namespace Fentaza.Relativity.Client.Utils
{
    static class Security
    {
        /// <summary>
        /// Decrypts a DPAPI protected value given as Base64 text. A value that is not protected
        /// throws (FormatException or CryptographicException).
        /// </summary>
        public static string Unprotect(string protectedValue, string entropy, DataProtectionScope scope)
        {
            byte[] data = Convert.FromBase64String(protectedValue);
            byte[] entropyBytes = string.IsNullOrEmpty(entropy) ? null : Encoding.UTF8.GetBytes(entropy);
            return Encoding.UTF8.GetString(ProtectedData.Unprotect(data, entropyBytes, scope));
        }
    }
}
