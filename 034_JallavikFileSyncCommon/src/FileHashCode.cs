/*
 * Describes a file by full name, UTC times, size and source host, and turns that description into
 * a Base64 matching hash code. It also carries a separately set content hash and its length.
 * GenerateMatchingHashCode first repairs invalid timestamps for local files and builds a field
 * list. When the concatenated fields equal the last key, it reuses the last result; otherwise it
 * hashes the fields, separated by ';', with Crc32. The lookup table and its lock can be missing
 * after deserialization, so Initialize re-creates them before use.
 */
using System;

using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Runtime.Serialization;
using Jallavik.Sync.Framework;
using System.Security.Cryptography;
using System.IO;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class FileHashCode : IFileAttributes
    {
        // hash lookup related
        [NonSerialized]
        private object _hashCodeLookUpSyncLock = new object();
        /// <summary>
        /// The lock above is not serialized, and under DataContract deserialization neither field
        /// initializer runs. Either field can therefore be null on a received object; Initialize
        /// restores both.
        /// </summary>
        private Dictionary<string, string> _hashCodeLookUp = new Dictionary<string,string>();

        public FileHashCode() : base()
        {
            Initialize();
        }

        private void Initialize()
        {
            if (this._hashCodeLookUpSyncLock == null)
            {
                this._hashCodeLookUpSyncLock = new object();
            }

            if (this._hashCodeLookUp == null)
            {
                this._hashCodeLookUp = new Dictionary<string, string>();
            }
        }

        /// <summary>
        /// True only when the hash bytes are present and FileHashLength is also non-zero.
        /// SetFileHash alone does not set the length.
        /// </summary>
        public bool IsFileHashAvailable()
        {
            return (FileHash != null && FileHash.Length > 0 && FileHashLength > 0);
        }

        /// <summary>
        /// Returns a new array, so callers cannot alter the stored hash. Null and empty both give
        /// null.
        /// </summary>
        public byte[] GetFileHashCopy()
        {
            if (FileHash == null || FileHash.Length == 0)
            {
                return null;
            }

            byte[] fileHashCopy = new byte[FileHash.Length];
            FileHash.CopyTo(fileHashCopy, 0);

            return fileHashCopy;
        }

        /// <summary>
        /// Null or empty input is ignored and leaves any earlier hash in place. FileHashLength is
        /// not changed, so callers set it themselves, as ComputeHash in HashModeFileDataRetriever
        /// does.
        /// </summary>
        public void SetFileHash(byte[] original)
        {
            if (original == null || original.Length == 0)
            {
                return;
            }

            FileHash = new byte[original.Length];
            original.CopyTo(FileHash, 0);
        }

        [DataMember]
        public byte[] FileHash { set; get; }
        [DataMember]
        public uint FileHashLength { set; get; }

        [DataMember]
        public string FullFileName { set; get; }

        [DataMember]
        public DateTime CreationTimeUtc { set; get; }
        [DataMember]
        public DateTime LastWriteTimeUtc { set; get; }
        [DataMember]
        public DateTime LastAccessTimeUtc { set; get; }
        [DataMember]
        public Int64 FileSize { set; get; }
        [DataMember]
        public string SourceServerName { set; get; }

        public string GenerateMatchingHashCode()
        {
            // Note:
            // We don't include LastAccessTimeUtc as others do since
            // 1. If the file is local then its attributes are already there
            // 2. If the file is remote then the remote file attributes are already there.
            // 3. IF we do checksum of file then LastAccessTimeUtc may change! So won't be able to 
            //    hashCode may not match later.
            FixInvalidTimestamps();

            List<string> hashData = new List<string>();
            // FullFileName must be non-null here. It is lower-cased so that paths differing only
            // in case match. The time format keeps whole seconds only.
            hashData.Add(FullFileName.ToLower());
            hashData.Add(CreationTimeUtc.ToString("yyyyMMddHHmmss"));
            hashData.Add(LastWriteTimeUtc.ToString("yyyyMMddHHmmss"));
            hashData.Add(FileSize.ToString());
            hashData.Add((SourceServerName != null ? SourceServerName : ""));

            // Save a string which is unique for this object
            StringBuilder tempHashLookupKey = new StringBuilder();
            // Example: for name C:\A.TXT, size 42 and no server, the key is c:\a.txt, then the two
            // 14-digit stamps, then 42. The stream below gets the same values each followed by
            // ';', so it ends in ";;" for the empty server.
            for (int i = 0; i < hashData.Count; i++)
            {
                tempHashLookupKey.Append(hashData[i]);
            }

            string lookupKey = tempHashLookupKey.ToString();

            string hashString;
            Initialize();
            // A hit returns the stored string. A miss empties the table first, so a single caller
            // only ever has its latest key cached.
            lock (this._hashCodeLookUpSyncLock)
            {
                // try the lookup service
                if (this._hashCodeLookUp.ContainsKey(lookupKey))
                {
                    hashString = _hashCodeLookUp[lookupKey];
                    return hashString;
                }

                // can't find it - so re-initialize the lookup table - since we only need caching for one hashsearch at a time
                _hashCodeLookUp.Clear();
            }

            // serialize it
            using (MemoryStream ms = new MemoryStream())
            using (StreamWriter w = new StreamWriter(ms))
            {
                foreach (string val in hashData)
                {
                    w.Write(val + ";");
                }
                // Flush moves the buffered text into ms, and rewinding lets the hasher read from
                // the start; without both steps it would hash an empty or partial stream.
                w.Flush();
                ms.Position = 0;

                // compute it
                Crc32 crc32 = new Crc32();
                // Hash bytes from the Crc32 hasher; they are Base64-encoded below to form the
                // returned string.
                byte[] md5hash = crc32.ComputeHash(ms);

                // encode it
                hashString = System.Convert.ToBase64String(md5hash);

                lock (this._hashCodeLookUpSyncLock)
                {
                    // save it for later lookup (only the one we've just calculated)
                    if (this._hashCodeLookUp.ContainsKey(lookupKey))
                    {
                        this._hashCodeLookUp[lookupKey] = hashString;
                    }
                    else
                    {
                        this._hashCodeLookUp.Add(lookupKey, hashString);
                    }
                }

                return hashString;
            }
        }

        private bool DateIsInvalid(DateTime? date)
        {
            // Callers here pass non-nullable DateTime values, so the result depends on
            // FileTimestampFixer.IsInvalidDate.
            return !date.HasValue || (date.HasValue && FileTimestampFixer.IsInvalidDate(date.Value));
        }

        public void FixInvalidTimestamps()
        {
            // Only files whose SourceServerName is this machine's host name are repaired; times
            // for other hosts are kept as received.
            if (this.SourceServerName != Dns.GetHostName())
            {
                return;
            }

            // Needs a non-null FullFileName, because FileInfo's constructor rejects null. Each
            // invalid time is taken from disk if the file exists, and a warning is logged if it is
            // still invalid afterwards.
            var f = new FileInfo(this.FullFileName);

            if (this.DateIsInvalid(this.CreationTimeUtc))
            {
                if (File.Exists(this.FullFileName))
                {
                    this.CreationTimeUtc = f.CreationTimeUtc;
                }
                if (this.DateIsInvalid(this.CreationTimeUtc))
                {
                    DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), string.Format("CreationTimeUtc is NULL or has an invalid value for file: '{0}'", this.FullFileName), 1);
                }
            }

            if (this.DateIsInvalid(this.LastWriteTimeUtc))
            {
                if (File.Exists(this.FullFileName))
                {
                    this.LastWriteTimeUtc = f.LastWriteTimeUtc;
                }
                if (this.DateIsInvalid(this.LastWriteTimeUtc))
                {
                    DebugWriter.WriteLine(WriterCategories.Join("warning", "filesync"), string.Format("LastWriteTimeUtc is NULL or has an invalid value for file: '{0}'", this.FullFileName), 1);
                }
            }
        }
    }
}
