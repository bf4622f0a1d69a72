/*
 * Snapshots the change data of a sync batch so it can travel with the batch: the constructor asks
 * the provider's retriever for each non-deleted change and copies the file metadata into
 * serializable file retrievers keyed by item id. Later, LoadChangeData answers from that
 * dictionary alone and never calls the provider again. The classic and hash-mode classes follow
 * the same steps over the two sync frameworks' types. The shared base holds the profile, the root
 * folder used to rebuild absolute paths, and the remote delegates.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using ClassicSync = Microsoft.Synchronization;
using ClassicFiles = Microsoft.Synchronization.Files;
using ExtendedSync = Microsoft.Synchronization.Extended;
using ExtendedFiles = Microsoft.Synchronization.Files.Extended;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// The change data of a whole change batch, taken from the file provider's own retriever when
    /// the batch is made, so that it can travel to the other server with the batch. Holds the
    /// profile of the sync and the delegates that reach the remote server.
    /// </summary>
    [Serializable]
    public abstract class BaseCachedChangeDataRetriever
    {
        /// <summary>
        /// Marked NonSerialized like the next delegate, so both are null on the receiving side
        /// after deserialization until something assigns them.
        /// </summary>
        [NonSerialized]
        public Func<List<FileHashCode>, ActionResult<FileHashCode>> RemoteHashCodeRetrieverFunction;

        [NonSerialized]
        public Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> RemoteFileAttributesRetrieverFunction;

        /// <summary>The profile of the sync the batch belongs to.</summary>
        public ISyncProfileActions Profile { get; set; }

        /// <summary>The synced folder on the source server.</summary>
        public string RootDirectoryPath { get; set; }

        /// <summary>
        /// A null profile gives null, a profile that already is a SyncProfileActions is reused as
        /// is, and any other profile is wrapped in a new SyncProfileActions.
        /// </summary>
        protected static SyncProfileActions ToProfileActions(BasicSyncProfile profile)
        {
            if (profile == null)
            {
                return null;
            }

            return profile as SyncProfileActions ?? new SyncProfileActions(profile);
        }

        protected string AbsolutePath(string relativePath)
        {
            // With no root the relative path is returned unchanged; a null relative path becomes
            // empty, so Path.Combine returns the root itself. For example, root "C:\site" and
            // "img\a.png" give "C:\site\img\a.png".
            return string.IsNullOrEmpty(this.RootDirectoryPath) ? relativePath : Path.Combine(this.RootDirectoryPath, relativePath ?? string.Empty);
        }
    }

    /// <summary>The cached change data of a classic file sync batch.</summary>
    [Serializable]
    public class ClassicCachedChangeDataRetriever : BaseCachedChangeDataRetriever, ClassicSync.IChangeDataRetriever
    {
        private ClassicSync.SyncIdFormatGroup _idFormats;

        public ClassicCachedChangeDataRetriever()
        {
            this.CacheData = new Dictionary<ClassicSync.SyncId, ClassicFileDataRetriever>();
        }

        /// <summary>Loads the data of every change of the batch from the provider's retriever.</summary>
        public ClassicCachedChangeDataRetriever(ClassicSync.IChangeDataRetriever retriever, ClassicSync.ChangeBatchBase changeBatch, string rootDirectoryPath, BasicSyncProfile profile)
            : this()
        {
            this.RootDirectoryPath = rootDirectoryPath;
            this.Profile = ToProfileActions(profile);
            // Falls back from the retriever's formats to the batch's and then to a new group, so
            // IdFormats is set even when the constructor returns early below.
            this._idFormats = retriever != null ? retriever.IdFormats : (changeBatch != null ? changeBatch.IdFormats : new ClassicSync.SyncIdFormatGroup());
            // Without both a retriever and a batch the cache stays empty, and every LoadChangeData
            // call returns null.
            if (retriever == null || changeBatch == null)
            {
                return;
            }

            foreach (ClassicSync.ItemChange change in changeBatch)
            {
                // Deleted items have no content to load. A repeated item id keeps the first entry,
                // which also keeps Dictionary.Add from throwing on the duplicate.
                if (change.ChangeKind == ClassicSync.ChangeKind.Deleted || this.CacheData.ContainsKey(change.ItemId))
                {
                    continue;
                }

                // Change data that is not a file retriever, or that comes back null, is left out
                // of the cache.
                var fileData = retriever.LoadChangeData(new ClassicSync.LoadChangeContext(change)) as ClassicFiles.IFileDataRetriever;
                if (fileData == null)
                {
                    continue;
                }

                var cached = new ClassicFileDataRetriever();
                cached.FileData = fileData.FileData;
                cached.RelativeDirectoryPath = fileData.RelativeDirectoryPath;
                // Uses the provider's absolute path when it has one, else rebuilds it from the
                // root folder and the file's relative path.
                cached.AbsoluteSourceFilePath = fileData.AbsoluteSourceFilePath ?? this.AbsolutePath(fileData.FileData.RelativePath);
                // Records the host name of the machine that builds the cache, where the provider's
                // retriever runs.
                cached.SourceServerName = Dns.GetHostName();
                this.CacheData.Add(change.ItemId, cached);
            }
        }

        public Dictionary<ClassicSync.SyncId, ClassicFileDataRetriever> CacheData { get; set; }

        public ClassicSync.SyncIdFormatGroup IdFormats
        {
            // Created lazily so the getter never returns null, even after the parameterless
            // constructor or deserialization.
            get { return _idFormats ?? (_idFormats = new ClassicSync.SyncIdFormatGroup()); }
        }

        /// <summary>The cached data of the change's item, or null.</summary>
        public object LoadChangeData(ClassicSync.LoadChangeContext loadChangeContext)
        {
            ClassicFileDataRetriever retriever;
            // An item that was never cached (deleted, duplicate or non-file) yields null rather
            // than an exception.
            return this.CacheData.TryGetValue(loadChangeContext.ItemChange.ItemId, out retriever) ? retriever : null;
        }
    }

    /// <summary>The cached change data of a hash-mode file sync batch.</summary>
    [Serializable]
    public class HashModeCachedChangeDataRetriever : BaseCachedChangeDataRetriever, ExtendedSync.IChangeDataRetriever
    {
        private ExtendedSync.SyncIdFormatGroup _idFormats;

        public HashModeCachedChangeDataRetriever()
        {
            this.CacheData = new Dictionary<ExtendedSync.SyncId, HashModeFileDataRetriever>();
        }

        /// <summary>Loads the data of every change of the batch from the provider's retriever.</summary>
        public HashModeCachedChangeDataRetriever(ExtendedSync.IChangeDataRetriever retriever, ExtendedSync.ChangeBatchBase changeBatch, string rootDirectoryPath, BasicSyncProfile profile)
            : this()
        {
            this.RootDirectoryPath = rootDirectoryPath;
            this.Profile = ToProfileActions(profile);
            this._idFormats = retriever != null ? retriever.IdFormats : (changeBatch != null ? changeBatch.IdFormats : new ExtendedSync.SyncIdFormatGroup());
            if (retriever == null || changeBatch == null)
            {
                return;
            }

            // Same steps as the classic constructor, using the extended framework's change,
            // context and file retriever types.
            foreach (ExtendedSync.ItemChange change in changeBatch)
            {
                if (change.ChangeKind == ExtendedSync.ChangeKind.Deleted || this.CacheData.ContainsKey(change.ItemId))
                {
                    continue;
                }

                var fileData = retriever.LoadChangeData(new ExtendedSync.LoadChangeContext(change)) as ExtendedFiles.IFileDataRetriever;
                if (fileData == null)
                {
                    continue;
                }

                var cached = new HashModeFileDataRetriever();
                cached.FileData = fileData.FileData;
                cached.RelativeDirectoryPath = fileData.RelativeDirectoryPath;
                cached.AbsoluteSourceFilePath = fileData.AbsoluteSourceFilePath ?? this.AbsolutePath(fileData.FileData.RelativePath);
                cached.SourceServerName = Dns.GetHostName();
                this.CacheData.Add(change.ItemId, cached);
            }
        }

        public Dictionary<ExtendedSync.SyncId, HashModeFileDataRetriever> CacheData { get; set; }

        public ExtendedSync.SyncIdFormatGroup IdFormats
        {
            get { return _idFormats ?? (_idFormats = new ExtendedSync.SyncIdFormatGroup()); }
        }

        /// <summary>The cached data of the change's item, or null.</summary>
        public object LoadChangeData(ExtendedSync.LoadChangeContext loadChangeContext)
        {
            HashModeFileDataRetriever retriever;
            // Lookup by item id only; the rest of the load context is ignored.
            return this.CacheData.TryGetValue(loadChangeContext.ItemChange.ItemId, out retriever) ? retriever : null;
        }
    }
}
