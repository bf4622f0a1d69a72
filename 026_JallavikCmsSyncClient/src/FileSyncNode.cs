/*
 * Tree node for a file sync listing: a named path that, when it is a directory, can hold child
 * nodes.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Client
{
    public class FileSyncNode
    {
        #region Properties

        public string Name { get; set; }
        public string Path { get; set; }
        public bool IsDirectory { get; set; }
        public List<FileSyncNode> Nodes { get; set; }

        #endregion
    }
}
