// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization.MetadataStorage.Extended):
// the metadata store of a file sync replica as the project's knowledge-file cleanup calls it. The
// store is the file at the given path; the file provider stand-in keeps no item metadata in it, so
// a replica reports no items and a cleanup has nothing to remove.
using System;
using System.IO;

namespace Microsoft.Synchronization.MetadataStorage.Extended
{
    public sealed class SqlMetadataStore : IDisposable
    {
        private readonly string _path;
        private bool _inTransaction;

        private SqlMetadataStore(string path)
        {
            _path = path;
        }

        public static SqlMetadataStore OpenStore(string storePath)
        {
            if (!File.Exists(storePath)) throw new FileNotFoundException("The metadata store does not exist.", storePath);
            return new SqlMetadataStore(storePath);
        }

        public ReplicaMetadata GetSingleReplicaMetadata()
        {
            return new ReplicaMetadata(_path);
        }

        public void BeginTransaction()
        {
            if (_inTransaction) throw new InvalidOperationException("A transaction is already open.");
            _inTransaction = true;
        }

        public void CommitTransaction()
        {
            _inTransaction = false;
        }

        public void RollbackTransaction()
        {
            _inTransaction = false;
        }

        public void Dispose()
        {
            _inTransaction = false;
        }
    }

    public sealed class ReplicaMetadata
    {
        internal ReplicaMetadata(string storePath)
        {
        }

        /// <summary>The number of items the replica tracks, and of those deleted (none here).</summary>
        public void GetItemCount(out uint totalItemCount, out uint deletedItemCount)
        {
            totalItemCount = 0;
            deletedItemCount = 0;
        }

        /// <summary>Removes the metadata of items deleted longer ago than the given age (none here).</summary>
        public void CleanupDeletedItems(TimeSpan timeSinceDeletion)
        {
        }
    }
}
