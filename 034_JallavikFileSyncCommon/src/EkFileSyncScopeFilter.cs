/*
 * Holds the include and exclude lists of file names and subfolders, plus an attribute mask, that
 * define a file sync's scope. It also hands out one lock object per list and one for the mask, for
 * threads that change them during a sync. Both constructors end in Initialize, so no list is null
 * afterwards. The lock properties create their objects lazily, because deserialisation runs
 * neither constructors nor field initialisers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The files and folders a file sync includes or leaves out, with a lock object per list for
    /// the threads that change them while a sync runs.
    /// </summary>
    [Serializable]
    [DataContract]
    public class EkFileSyncScopeFilter
    {
        /// <summary>
        /// Not serialised, so after deserialisation these fields are null until a lock property
        /// first asks for one.
        /// </summary>
        [NonSerialized] private object _fileNameExcludesSyncLock = new object();
        [NonSerialized] private object _fileNameIncludesSyncLock = new object();
        [NonSerialized] private object _subdirectoryExcludesSyncLock = new object();
        [NonSerialized] private object _attributeExcludeMaskSyncLock = new object();

        public EkFileSyncScopeFilter()
        {
            this.Initialize();
        }

        /// <summary>
        /// The lists are stored by reference, so the caller and this filter share them; a null list
        /// becomes an empty one in Initialize.
        /// </summary>
        public EkFileSyncScopeFilter(List<string> fileNameExcludes, List<string> subdirectoryExcludes, FileAttributes attributeExcludeMask, List<string> fileNameIncludes, List<string> subdirectoryIncludes)
        {
            this.FileNameExcludes = fileNameExcludes;
            this.SubdirectoryExcludes = subdirectoryExcludes;
            this.AttributeExcludeMask = attributeExcludeMask;
            this.FileNameIncludes = fileNameIncludes;
            this.SubdirectoryIncludes = subdirectoryIncludes;
            this.Initialize();
        }

        [DataMember]
        public List<string> FileNameExcludes { get; set; }

        [DataMember]
        public List<string> FileNameIncludes { get; set; }

        [DataMember]
        public List<string> SubdirectoryExcludes { get; set; }

        [DataMember]
        public List<string> SubdirectoryIncludes { get; set; }

        [DataMember]
        public FileAttributes AttributeExcludeMask { get; set; }

        /// <summary>
        /// Once created, the same object is returned on every call, so all threads lock on one
        /// instance per list.
        /// </summary>
        public object FileNameExcludesSyncLock { get { return Lock(ref _fileNameExcludesSyncLock); } }

        public object FileNameIncludesSyncLock { get { return Lock(ref _fileNameIncludesSyncLock); } }

        public object SubdirectoryExcludesSyncLock { get { return Lock(ref _subdirectoryExcludesSyncLock); } }

        public object AttributeExcludeMaskSyncLock { get { return Lock(ref _attributeExcludeMaskSyncLock); } }

        /// <summary>Gives every list that is missing (after deserialisation, say) an empty one.</summary>
        public void Initialize()
        {
            if (this.FileNameExcludes == null) this.FileNameExcludes = new List<string>();
            if (this.FileNameIncludes == null) this.FileNameIncludes = new List<string>();
            if (this.SubdirectoryExcludes == null) this.SubdirectoryExcludes = new List<string>();
            if (this.SubdirectoryIncludes == null) this.SubdirectoryIncludes = new List<string>();
        }

        private static object Lock(ref object syncLock)
        {
            if (syncLock == null)
            {
                // CompareExchange stores the new object only while the field is still null; when
                // two threads race, the loser's object is dropped and both return the winner's,
                // read back from the field.
                System.Threading.Interlocked.CompareExchange(ref syncLock, new object(), null);
            }
            return syncLock;
        }
    }
}
