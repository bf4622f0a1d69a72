using System;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace Jallavik.Sync.Framework
{
    /// <summary>
    /// A value on its way between two sync servers: the plain text, the cipher text, and the
    /// symmetric key and IV that encrypt it, themselves encrypted with the target server's
    /// certificate.
    /// </summary>
    [Serializable]
    public class EncryptionDetail
    {
        public string DecryptedString { get; set; }
        public string EncryptedString { get; set; }
        public byte[] EncryptedSymmetricKey { get; set; }
        public byte[] EncryptedSymmetricIV { get; set; }

        // The plain key and IV of the values encrypted so far; they stay on this machine.
        [NonSerialized] internal byte[] SymmetricKey;
        [NonSerialized] internal byte[] SymmetricIV;
    }

    /// <summary>
    /// Encrypts values with AES; the AES key and IV travel encrypted with the RSA key of the
    /// certificate named after the server (subject or friendly name), found in the machine's or the
    /// user's personal store.
    /// </summary>
    public static class CryptoManager
    {
        /// <summary>
        /// Encrypts detail.DecryptedString for serverName. The key and IV that an earlier call left on
        /// the detail are used again (so several values share one pair), else a new pair is made.
        /// </summary>
        public static EncryptionDetail Encrypt(string serverName, EncryptionDetail detail)
        {
            X509Certificate2 certificate = FindCertificate(serverName);
            using (RSA rsa = certificate.GetRSAPublicKey())
            using (Aes aes = Aes.Create())
            {
                if (Safe.List(detail.SymmetricKey) && Safe.List(detail.SymmetricIV))
                {
                    aes.Key = detail.SymmetricKey;
                    aes.IV = detail.SymmetricIV;
                }
                else
                {
                    aes.GenerateKey();
                    aes.GenerateIV();
                    detail.SymmetricKey = aes.Key;
                    detail.SymmetricIV = aes.IV;
                    detail.EncryptedSymmetricKey = rsa.Encrypt(aes.Key, RSAEncryptionPadding.OaepSHA1);
                    detail.EncryptedSymmetricIV = rsa.Encrypt(aes.IV, RSAEncryptionPadding.OaepSHA1);
                }

                using (ICryptoTransform encryptor = aes.CreateEncryptor())
                {
                    byte[] plain = Encoding.UTF8.GetBytes(detail.DecryptedString ?? string.Empty);
                    detail.EncryptedString = Convert.ToBase64String(encryptor.TransformFinalBlock(plain, 0, plain.Length));
                }
            }
            return detail;
        }

        /// <summary>Decrypts detail.EncryptedString with the private key of serverName's certificate.</summary>
        public static EncryptionDetail Decrypt(EncryptionDetail detail, string serverName)
        {
            X509Certificate2 certificate = FindCertificate(serverName);
            using (RSA rsa = certificate.GetRSAPrivateKey())
            using (Aes aes = Aes.Create())
            {
                if (rsa == null) throw new CryptographicException("The certificate of " + serverName + " has no private key.");
                aes.Key = rsa.Decrypt(detail.EncryptedSymmetricKey, RSAEncryptionPadding.OaepSHA1);
                aes.IV = rsa.Decrypt(detail.EncryptedSymmetricIV, RSAEncryptionPadding.OaepSHA1);
                using (ICryptoTransform decryptor = aes.CreateDecryptor())
                {
                    byte[] cipher = Convert.FromBase64String(detail.EncryptedString ?? string.Empty);
                    detail.DecryptedString = Encoding.UTF8.GetString(decryptor.TransformFinalBlock(cipher, 0, cipher.Length));
                }
            }
            return detail;
        }

        private static X509Certificate2 FindCertificate(string serverName)
        {
            foreach (StoreLocation location in new[] { StoreLocation.LocalMachine, StoreLocation.CurrentUser })
            {
                X509Store store = new X509Store(StoreName.My, location);
                try
                {
                    store.Open(OpenFlags.ReadOnly);
                    foreach (X509Certificate2 certificate in store.Certificates)
                    {
                        if (string.Equals(certificate.FriendlyName, serverName, StringComparison.OrdinalIgnoreCase)
                            || string.Equals(certificate.GetNameInfo(X509NameType.SimpleName, false), serverName, StringComparison.OrdinalIgnoreCase))
                        {
                            return certificate;
                        }
                    }
                }
                finally
                {
                    store.Close();
                }
            }
            throw new CryptographicException("No certificate found for server " + serverName + ".");
        }
    }
}
