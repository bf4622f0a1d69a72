using System;
using System.Security.Cryptography;
using System.Text;

namespace Jallavik.Crypto
{
    /// <summary>
    /// The password hashes the CMS stores (Jallavik.Crypto, JallavikCrypto.dll in the DLL lists):
    /// the Base64 SHA-384 hash of the password's UTF-8 bytes, or the legacy Base64 SHA-1 hash.
    /// </summary>
    public static class Encryption
    {
        /// <summary>True when hash, a stored password hash of either kind, is that of text.</summary>
        public static bool VerifyHash(string hash, string text)
        {
            if (string.IsNullOrEmpty(hash) || text == null)
            {
                return false;
            }
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            using (HashAlgorithm sha384 = SHA384.Create())
            using (HashAlgorithm sha1 = SHA1.Create())
            {
                return hash == Convert.ToBase64String(sha384.ComputeHash(bytes)) || hash == Convert.ToBase64String(sha1.ComputeHash(bytes));
            }
        }
    }
}
