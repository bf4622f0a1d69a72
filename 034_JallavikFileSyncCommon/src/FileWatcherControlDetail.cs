namespace Jallavik.FileSync.Common
{
    using System;
    using System.IO;
    using System.Runtime.Serialization;

    /// <summary>
    /// Container to hold a FileSystemWatcher instance
    /// </summary>
    [Serializable]
    [DataContract]
    public class FileWatcherControlDetail
    {

        /// <summary>
        /// System FileSystemWatcher instance (not the same thing as an Jallavik OmniInstanceFileSystemWatcher)
        /// </summary>
        [DataMember]
        public FileSystemWatcher Watcher { get; set; }

        /// <summary>
        /// Time when this FileWatcher instance was disabled
        /// </summary>
        [DataMember]
        public Nullable<DateTime> DisableTime { get; set; }
    }
}
