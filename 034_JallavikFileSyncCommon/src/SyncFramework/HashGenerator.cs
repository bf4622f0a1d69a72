/*
 * Turns a sequence of values into a fixed-size key by rendering each value as text, joining them
 * with ';' and encoding the result as UTF-8. The bytes are then hashed in one of two ways: by the
 * Crc32 type, giving bytes or lowercase hex, or by the in-file xxHash64 routine, giving a 16-digit
 * hex string. XxHash64 does its mixing through Round, Merge and Rotl with the five constants.
 * DataPartitioner, alongside, cuts a sequence into ordered batches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Framework
{
    /// <summary>
    /// Hashes of a list of values (joined with ';' and taken as UTF-8): CRC-32, for file and
    /// folder keys, and xxHash64, for keys of id lists.
    /// </summary>
    public static class HashGenerator
    {
        /// <summary>
        /// These multipliers drive every xxHash64 mixing step. All arithmetic on them is ulong and
        /// wraps modulo 2^64 in the default unchecked context.
        /// </summary>
        private const ulong Prime1 = 11400714785074694791UL;
        private const ulong Prime2 = 14029467366897019727UL;
        private const ulong Prime3 = 1609587929392839161UL;
        private const ulong Prime4 = 9650029242287828579UL;
        private const ulong Prime5 = 2870177450012600261UL;

        public static byte[] GenerateCrc32Hash<T>(IEnumerable<T> values)
        {
            // The Crc32 instance is disposed after a single hash. A null or empty sequence hashes
            // the empty byte array.
            using (var crc32 = new Crc32())
            {
                return crc32.ComputeHash(Bytes(values));
            }
        }

        public static string GenerateCrc32HashString<T>(IEnumerable<T> values)
        {
            return ToHex(GenerateCrc32Hash(values));
        }

        public static string GenerateXXHashString<T>(IEnumerable<T> values)
        {
            // The seed is 0. "x16" pads to exactly 16 lowercase hex digits, so a hash of 0xAB
            // prints as 00000000000000ab.
            return XxHash64(Bytes(values), 0).ToString("x16");
        }

        private static byte[] Bytes<T>(IEnumerable<T> values)
        {
            // A null sequence counts as empty. Each value goes through Convert.ToString, so [1, 2]
            // becomes the bytes of "1;2".
            return Encoding.UTF8.GetBytes(string.Join(";", (values ?? Enumerable.Empty<T>()).Select(v => Convert.ToString(v))));
        }

        private static string ToHex(byte[] bytes)
        {
            var sb = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
            {
                sb.Append(b.ToString("x2"));
            }
            return sb.ToString();
        }

        private static ulong XxHash64(byte[] data, ulong seed)
        {
            int length = data.Length, i = 0;
            ulong h;
            // Inputs of 32 bytes or more are first consumed in 32-byte stripes across four
            // accumulators. Shorter inputs go straight to the tail steps.
            if (length >= 32)
            {
                ulong v1 = seed + Prime1 + Prime2, v2 = seed + Prime2, v3 = seed, v4 = seed - Prime1;
                for (; i <= length - 32; i += 32)
                {
                    v1 = Round(v1, BitConverter.ToUInt64(data, i));
                    v2 = Round(v2, BitConverter.ToUInt64(data, i + 8));
                    v3 = Round(v3, BitConverter.ToUInt64(data, i + 16));
                    v4 = Round(v4, BitConverter.ToUInt64(data, i + 24));
                }
                h = Rotl(v1, 1) + Rotl(v2, 7) + Rotl(v3, 12) + Rotl(v4, 18);
                h = Merge(h, v1); h = Merge(h, v2); h = Merge(h, v3); h = Merge(h, v4);
            }
            else
            {
                h = seed + Prime5;
            }

            // The tail takes the remaining 8-byte words, then at most one 4-byte word, then the
            // last single bytes. For 13 bytes: h = Prime5 + 13, one 8-byte word (i goes to 8), one
            // 4-byte word (i goes to 12) and one byte.
            h += (ulong)length;
            for (; i <= length - 8; i += 8)
            {
                h ^= Round(0, BitConverter.ToUInt64(data, i));
                h = Rotl(h, 27) * Prime1 + Prime4;
            }
            if (i <= length - 4)
            {
                h ^= BitConverter.ToUInt32(data, i) * Prime1;
                h = Rotl(h, 23) * Prime2 + Prime3;
                i += 4;
            }
            for (; i < length; i++)
            {
                h ^= data[i] * Prime5;
                h = Rotl(h, 11) * Prime1;
            }

            // The final shifts and multiplies spread every input bit over the whole result.
            h ^= h >> 33; h *= Prime2; h ^= h >> 29; h *= Prime3; h ^= h >> 32;
            return h;
        }

        private static ulong Round(ulong acc, ulong input)
        {
            acc += input * Prime2;
            return Rotl(acc, 31) * Prime1;
        }

        private static ulong Merge(ulong acc, ulong val)
        {
            acc ^= Round(0, val);
            return acc * Prime1 + Prime4;
        }

        private static ulong Rotl(ulong x, int r)
        {
            // Callers pass r from 1 to 31.
            return (x << r) | (x >> (64 - r));
        }
    }

    /// <summary>Splits a sequence into lists of at most the given size, in order.</summary>
    public static class DataPartitioner
    {
        public static List<List<T>> PartitionBy<T>(int size, IEnumerable<T> source)
        {
            // A size below 1 throws. A null source gives an empty result.
            if (size < 1) throw new ArgumentOutOfRangeException("size");
            var result = new List<List<T>>();
            List<T> current = null;
            foreach (T item in source ?? Enumerable.Empty<T>())
            {
                // A new batch opens only when an item arrives and the last batch is full, so no
                // empty batch is ever added. For example, 5 items with size 2 give batches of 2, 2
                // and 1.
                if (current == null || current.Count == size)
                {
                    current = new List<T>(size);
                    result.Add(current);
                }
                current.Add(item);
            }
            return result;
        }
    }
}
