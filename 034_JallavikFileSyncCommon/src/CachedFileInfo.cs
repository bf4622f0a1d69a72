/*
 * Snapshots a FileInfo into a plain serializable record, so its values can be passed on without
 * the live FileInfo.
 */
namespace Jallavik.FileSync.Common
{
    using System.IO;
    using System.Runtime.Serialization;

    /// <summary>
    /// Stripped down CachedFileInfo for engine usage
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class CachedFileInfo
    {
        /// <summary>
        /// Leaves every member at its default, for example Exists false, Length 0 and null names.
        /// </summary>
        public CachedFileInfo()
        {
        }
        /// <summary>
        /// Constructor fromthe System.IO.FileInfo, minus the cache stuffs
        /// </summary>
        /// <param name="info">System.IO.FileInfo</param>
        public CachedFileInfo(System.IO.FileInfo info)
        {
            this.DirectoryName = info.DirectoryName;
            this.Exists = info.Exists;
            this.IsReadOnly = info.IsReadOnly;
            // FileInfo.Length throws FileNotFoundException for a missing file, so a missing file
            // records 0 instead.
            this.Length = this.Exists ? info.Length : 0;
            this.Name = info.Name;
            this.FullName = info.FullName;
            // The members above come from the FileInfo as passed in; the two timestamps below are
            // read after Refresh re-reads the file system.
            info.Refresh();
            this.CreationTimeUtc = info.CreationTimeUtc;
            this.LastWriteTimeUtc = info.LastWriteTimeUtc;
        }
        [DataMember]
        public string DirectoryName { get; set; }
        [DataMember]
        public bool Exists { get; set; }
        [DataMember]
        public bool IsReadOnly { get; set; }
        [DataMember]
        public long Length { get; set; }
        [DataMember]
        public string Name { get; set; }
        [DataMember]
        public string FullName { get; set; }
        [DataMember]
        public System.DateTime CreationTimeUtc { get; set; }
        [DataMember]
        public System.DateTime LastWriteTimeUtc { get; set; }
    }

}
