/*
 * Produces random machine-key settings: a 128-character hex validation key, a 64-character hex
 * decryption key, and fixed algorithm names.
 */
using System.Security.Cryptography;
using System.Text;

namespace Jallavik.Cloud.Azure
{
    internal class MachineKeyValue
    {
        internal string decryption { get; set; }
        internal string decryptionKey { get; set; }
        internal string validation { get; set; }
        internal string validationKey { get; set; }
    }
}

namespace Jallavik.Cloud.Azure.Package
{
    internal static class MachineKey
    {
        /// <summary>
        /// Create a machine key
        /// </summary>
        /// <param name="len">key length</param>
        /// <returns></returns>
        static string GenerateKey(int len = 128)
        {
            // Each byte becomes two uppercase hex digits, so len/2 bytes give len characters. For
            // example, 128 gives 64 bytes and 128 characters, while an odd 65 rounds down to 32
            // bytes and 64 characters.
            byte[] bytes = new byte[len / 2];
            RNGCryptoServiceProvider cr = new RNGCryptoServiceProvider();

            cr.GetBytes(bytes);

            StringBuilder sb = new StringBuilder(len);
            for (int i = 0; i < bytes.Length; i++)
            {
                sb.Append(string.Format("{0:X2}", bytes[i]));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Validation and decryption keys come from separate GenerateKey calls, so each draws its
        /// own random bytes.
        /// </summary>
        internal static MachineKeyValue GenerateMachineKey()
        {
            return new MachineKeyValue
            {
                validationKey = GenerateKey(128),
                decryptionKey = GenerateKey(64),
                validation = "SHA1",
                decryption = "AES"  
            };
        }
    }
}
