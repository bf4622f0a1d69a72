// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization.MetadataStorage): the
// metadata store of a replica, kept in one file, as the project's simple sync providers create,
// open and close it. The store is the file at the given path; the plain simple-provider stand-in
// records no item metadata in it.
using System;
using System.IO;

namespace Microsoft.Synchronization.MetadataStorage
{
    public abstract class MetadataStore : IDisposable
    {
        public abstract void Dispose();
    }

    public sealed class SqlMetadataStore : MetadataStore
    {
        private SqlMetadataStore(string storePath)
        {
            StorePath = storePath;
        }

        internal string StorePath { get; private set; }

        /// <summary>Creates the store's file; a file already at the path is refused.</summary>
        public static SqlMetadataStore CreateStore(string storePath)
        {
            if (File.Exists(storePath)) throw new IOException("The metadata store already exists: " + storePath);
            using (File.Create(storePath))
            {
            }

            return new SqlMetadataStore(storePath);
        }

        public static SqlMetadataStore OpenStore(string storePath)
        {
            if (!File.Exists(storePath)) throw new FileNotFoundException("The metadata store does not exist.", storePath);
            return new SqlMetadataStore(storePath);
        }

        public override void Dispose()
        {
        }
    }
}
