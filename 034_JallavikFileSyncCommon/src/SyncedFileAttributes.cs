namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Defines class that holds file attributes
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncedFileAttributes : IFileAttributes
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SyncedFileAttributes" /> class.
        /// </summary>
        public SyncedFileAttributes()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SyncedFileAttributes" /> class.
        /// </summary>
        /// <param name="code">The code.</param>
        public SyncedFileAttributes(FileHashCode code)
        {
            // Only the three time stamps are copied from the code; FullFileName stays null and has
            // to be set by the caller.
            this.CreationTimeUtc = code.CreationTimeUtc;
            this.LastAccessTimeUtc = code.LastAccessTimeUtc;
            this.LastWriteTimeUtc = code.LastWriteTimeUtc;
        }

        /// <summary>
        /// Gets or sets the full name of the file.
        /// </summary>
        /// <value>
        /// The full name of the file.
        /// </value>
        [DataMember]
        public string FullFileName { get; set; }

        /// <summary>
        /// Gets or sets the creation time UTC.
        /// </summary>
        /// <value>
        /// The creation time UTC.
        /// </value>
        [DataMember]
        public DateTime CreationTimeUtc { get; set; }

        /// <summary>
        /// Gets or sets the last write time UTC.
        /// </summary>
        /// <value>
        /// The last write time UTC.
        /// </value>
        [DataMember]
        public DateTime LastWriteTimeUtc { get; set; }

        /// <summary>
        /// Gets or sets the last access time UTC.
        /// </summary>
        /// <value>
        /// The last access time UTC.
        /// </value>
        [DataMember]
        public DateTime LastAccessTimeUtc { get; set; }
    }
}
