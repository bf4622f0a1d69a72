/*
 * Computes a CRC-32 one chunk at a time. Initialize sets the running register to all ones,
 * HashCore folds each byte into it through a shared 256-entry table, and HashFinal inverts the
 * register to give the checksum.
 */
using System;
using System.Security.Cryptography;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The CRC-32 checksum (IEEE 802.3, reflected polynomial 0xEDB88320) as a hash algorithm; the
    /// hash is the four bytes of the checksum, most significant first.
    /// </summary>
    public sealed class Crc32 : HashAlgorithm
    {
        /// <summary>
        /// Built once per process and shared read-only by every instance.
        /// </summary>
        private static readonly uint[] Table = CreateTable();
        private uint _crc;

        public Crc32()
        {
            HashSizeValue = 32;
            Initialize();
        }

        public override void Initialize()
        {
            _crc = 0xFFFFFFFF;
        }

        protected override void HashCore(byte[] array, int ibStart, int cbSize)
        {
            uint crc = _crc;
            for (int i = ibStart; i < ibStart + cbSize; i++)
            {
                // Handles one byte per step: the low byte of the register XORed with the input
                // picks a table entry, which is combined with the register shifted right by 8.
                crc = (crc >> 8) ^ Table[(crc ^ array[i]) & 0xFF];
            }
            _crc = crc;
        }

        protected override byte[] HashFinal()
        {
            uint value = ~_crc;
            // Big-endian order: the standard check value 0xCBF43926 for "123456789" comes out as
            // CB F4 39 26.
            return new[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value };
        }

        private static uint[] CreateTable()
        {
            var table = new uint[256];
            for (uint n = 0; n < 256; n++)
            {
                uint c = n;
                for (int k = 0; k < 8; k++)
                {
                    // Each entry is its index put through eight shift-and-XOR steps, one for each
                    // bit of the byte.
                    c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1;
                }
                table[n] = c;
            }
            return table;
        }
    }
}
