/*
 * Compares two files byte for byte and computes CRC32 checksums of file contents through the Crc32
 * class, either as a lowercase hex string or as a raw byte array with its length. The hash methods
 * open files with FileShare.ReadWrite, so a file another process still holds open for writing can
 * be hashed.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    public static class FileComparisonHelper
    {
        /// <summary>
        /// Files are compared in 8-byte chunks, each read as one Int64 so a chunk needs a single
        /// comparison.
        /// </summary>
        private const int BYTES_TO_READ = sizeof(Int64);

        public static bool AreFilesSame(FileInfo first, FileInfo second)
        {
            // Files of different length can never match, so no data is read; two empty files pass
            // this check and, with zero iterations, are reported equal.
            if (first.Length != second.Length)
                return false;

            // Number of 8-byte chunks, rounded up: a 20-byte file gives 20/8 = 2.5, so 3 reads,
            // the last of which brings only 4 new bytes.
            int iterations = (int)Math.Ceiling((double)first.Length / BYTES_TO_READ);

            using (FileStream fs1 = first.OpenRead())
            using (FileStream fs2 = second.OpenRead())
            {
                byte[] one = new byte[BYTES_TO_READ];
                byte[] two = new byte[BYTES_TO_READ];

                for (int i = 0; i < iterations; i++)
                {
                    fs1.Read(one, 0, BYTES_TO_READ);
                    fs2.Read(two, 0, BYTES_TO_READ);

                    if (BitConverter.ToInt64(one, 0) != BitConverter.ToInt64(two, 0))
                        return false;
                }
            }

            return true;
        }


        private static object _getFileHashSyncLock = new object();
        /// <summary>
        /// 
        /// NOTE: 
        /// if any concurrency issues show up, please ensure we do not have this bug which is being discussed at
        /// http://stackoverflow.com/questions/3875958/system-security-cryptography-cryptographicexception-hash-wasnt-previously-comp
        /// </summary>
        public static string GetFileHash(string filePath)
        {
            using (var stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                return GetFileHash(stream);
            }
        }

        public static string GetFileHash(FileStream stream)
        {
            StringBuilder fileHashString = new StringBuilder();
            // A null stream yields an empty string rather than an exception.
            if (stream != null)
            {
                // Rewinds before hashing so the whole file is covered whatever the caller's
                // position, and again afterwards so the caller gets the stream back at its start.
                stream.Seek(0, SeekOrigin.Begin);
                Crc32 crc32 = new Crc32();

                byte[] fileHash = crc32.ComputeHash(stream);
                foreach (byte h in fileHash)
                {
                    fileHashString.Append(h.ToString("x2"));
                }
                stream.Seek(0, SeekOrigin.Begin);
            }
            return fileHashString.ToString();
        }


        private static object _generateFileHashSyncLock = new object();

        public static bool GenerateFileHash(string filePath, ref byte[] fileHash, ref uint fileHashLength)
        {
            // A missing or empty path returns false and leaves both ref arguments untouched.
            if (String.IsNullOrEmpty(filePath) || !File.Exists(filePath))
            {
                return false;
            }

            using (var stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                stream.Seek(0, SeekOrigin.Begin);
                Crc32 crc32 = new Crc32();
                fileHash = crc32.ComputeHash(stream);
                fileHashLength = (uint)fileHash.Length;
            }

            return true;
        }
    }
}
