/*
 * Holds the file sync filters and the list of folders configured for recursive sync.
 */
using System.Collections.Generic;
using Jallavik.FileSync.Framework;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    class SyncOperationParams
    {
        internal SyncOperationParams()
        {
            // The folder list starts empty rather than null, while Filter stays null until it is
            // assigned.
            FoldersConfiguredForRecursiveSync = new List<FolderToSync>();
        }
        internal List<FileSyncFilter> Filter { get; set; }

        internal List<FolderToSync> FoldersConfiguredForRecursiveSync { get; set; }
    }
}
